' Handles the release of the draggable triangle piece triangle50_1 on Panel1. It tries to attach
' it to a piece already placed there in one of three ways, tried in order: to the right of a
' piece, to its left, or on top of it. For each attempt it reads colour codes through
' couleur_triangle and edge numbers through chiffrage, all passed through class fields. It then
' looks for further neighbours and pulls the piece back if it overlaps another piece. A successful
' drop opens a calculseul form holding one to three arithmetic pairs for the current operation and
' increases the placement counter.
Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' Ends in one of three ways: the piece snaps and a form opens, the piece returns to
    ''' triangle50_2's position, or the handler leaves early through Exit Sub. The flags, codes and
    ''' numbers it works with are class fields, not locals, so their values stay after the call
    ''' ends. The helpers couleur_triangle and chiffrage exchange data with this handler only
    ''' through those fields.
    ''' </summary>
    Private Sub triangle50_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_1.MouseUpEvent
        ' One form variable per placement path. Path two runs only when trg1 is 0, and path three
        ' only when trg1 and trg2 are both 0, so a single call creates at most one of these forms.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' A right click swaps this piece for triangle50_2, brought to the front. The drop handling
        ' below does not run for that click.
        If e.button = 2 Then
            triangle50_1.Visible = False
            triangle50_2.Visible = True
            triangle50_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. A button code other than 1 or 2 still runs
        ' the drop logic below but leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every flag is reset on each release so that results from an earlier drop are not reused.
        ' trgN records that an anchor piece was found in path N, trdN records a side neighbour and
        ' trhN records a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own fixed edge numbers. Each one is paired with the touching edge
        ' value of a neighbour: chiffre1g with a value read from a "d" code, chiffre1d with one
        ' read from a "g" code, and chiffre1b with one read from an "h" code.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 5
        ' The nested loops build names for indices 1 to 61 with suffixes 2, 4 and 6, and compare
        ' each name with every control in Panel1. One pass therefore makes 183 full scans of
        ' Panel1.Controls. A built name with no matching control simply never matches.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece that is already placed, since this handler
                        ' disables triangle50_1 itself when it snaps. Only placed pieces whose Top
                        ' lies above socle1.Top minus one piece height can serve as the first
                        ' anchor. The neighbour passes further down do not apply this height
                        ' filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 removes the eight letters of "triangle" and
                            ' keeps the rest, so "triangle12_4" gives "12_4" and couleur1 becomes
                            ' "coul12_4d". A length of 12 covers every index and suffix this loop
                            ' can build.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read after it,
                            ' so these lines must stay in this order. The call is made for every
                            ' placed candidate, including ones far from the dropped piece.
                            couleur_triangle()
                            ' This tests whether the drop point lies within 10 pixels of the slot
                            ' just right of the candidate (ctrl.Left + 30). For example, a
                            ' candidate at Top 200, Left 100 and a drop at Top 205, Left 138 give
                            ' differences of 5 and 8, so the test passes.
                            If (triangle50_1.Top - ctrl.Top <= 10 And triangle50_1.Top - ctrl.Top >= -10) And (triangle50_1.Left - (ctrl.Left + 30) <= 10 And triangle50_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' Any of the codes 1 to 4 on the candidate's "d" side allows the
                                ' join. Any other code rejects the whole drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre and fills chiffred. The value is
                                    ' copied into chiffre2d straight away because later chiffrage
                                    ' calls overwrite chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is needed because the later
                                    ' neighbour and overlap passes test with exact equality (Left
                                    ' ± 30, Top + 53). The scan continues after a snap, so later
                                    ' candidates are tested against the new position.
                                    triangle50_1.Top = ctrl.Top
                                    triangle50_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. It also makes the
                                    ' overlap pass see triangle50_1 itself, which is why that pass
                                    ' excludes its name.
                                    triangle50_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected join sends the piece back to where triangle50_2
                                    ' sits. It leaves before any form is created or the counter is
                                    ' changed.
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' Looks for a placed piece exactly one slot to the right (Left + 30, same Top) and reads
        ' that piece's "g" code. Unlike the anchor pass, this pass has no height filter.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle50_1.Left + 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                    ' Only codes 3 and 4 are accepted on the neighbour's "g" side.
                                    ' On rejection the piece is re-enabled as well as moved,
                                    ' because it was disabled when it snapped.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The value is kept in chiffre3g for the second row of the
                                        ' form, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        triangle50_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed piece exactly one row below. For example, if triangle50_1 snapped to
        ' Top 200, the piece below must sit at Top 253 with the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle50_1.Top + 53 = ctrl3.Top And triangle50_1.Left = ctrl3.Left Then
                                    ' Only codes 1 and 4 are accepted on the "h" code of the piece
                                    ' below. Any other code undoes the placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        triangle50_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap pass checks the odd suffixes 1, 3 and 5, the other family from the anchor
        ' passes. If a placed piece sits at exactly the same Top and Left, the drop is undone. The
        ' pass runs whether or not an anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name check is needed because triangle50_1 is itself built by
                            ' this loop (h = 50, i = 1), is disabled after snapping and always
                            ' shares its own coordinates. Without the check, every snapped drop
                            ' would be undone.
                            If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                triangle50_1.Enabled = True
                                triangle50_1.Top = triangle50_2.Top
                                triangle50_1.Left = triangle50_2.Left
                                triangle50_1.Enabled = True
                                Exit Sub

                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' A new calculseul form is created for each successful drop in this path. Show does not
        ' block, so the fields below are filled after the form is already on screen.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' operation chooses the sign. 1 adds in a fixed order, 2 and 4 put the larger number
            ' first, and 3 puts the two numbers in a random order.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For example, chiffre2d = 3 and chiffre1g = 2 give "3 - 2", while chiffre2d = 1
                ' gives "2 - 1". When the two are equal, the Else branch runs and shows the same
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2. For example, Rnd = 0.7 gives 2.4, which
                ' becomes 2.
                Randomize()
                ' mul is a field shared by all the random-order blocks in this handler. Each block
                ' sets it again before reading it.
                mul = Int((2 * Rnd()) + 1)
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

            ' The second row is filled only when a right neighbour was found. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d, using the same ordering rules as
            ' the first row.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the value from the piece below (chiffre4h) with chiffre1b.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no neighbour shows "/" in both operand boxes, and its result box is
            ' disabled so it cannot be answered.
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
            ' When only the first row exists, the total box is disabled as well, because there is
            ' nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets the text nombrechiffre followed
            ' by " x" (for example, 3 gives "3 x"). Labels m3 to m6 change only for rows that have
            ' a pair.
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
        ' Path two mirrors path one. It runs only when path one found no anchor, and it places the
        ' piece to the left of a placed anchor, joining through the anchor's "g" side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is ctrl.Left - 30. For example, an anchor at
                                ' Left 100 accepts a drop whose Left is between 60 and 80, and the
                                ' piece then snaps to Left 70.
                                If (triangle50_1.Top - ctrl.Top <= 10 And triangle50_1.Top - ctrl.Top >= -10) And (triangle50_1.Left - (ctrl.Left - 30) <= 10 And triangle50_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The value is kept in chiffre2g for the first row, where
                                        ' it is paired with chiffre1d. gauche is set to 1 only
                                        ' here and is not reset anywhere in this handler.
                                        chiffre2g = chiffreg
                                        triangle50_1.Top = ctrl.Top
                                        triangle50_1.Left = ctrl.Left - 30
                                        triangle50_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Looks for a placed piece exactly one slot to the left (Left - 30, same Top). Any of
            ' the codes 1 to 4 on its "d" side is accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_1.Left - 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check for a piece below is the same as in path one. It requires the exact Top +
            ' 53 and accepts only "h" codes 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle50_1.Top + 53 = ctrl3.Top And triangle50_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rule as in path one, applied to the position found in this path. The
            ' name exclusion is needed for the same reason.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                    triangle50_1.Enabled = True
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    triangle50_1.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' calcul2 pairs chiffre2g with chiffre1d in row one, chiffre3d with chiffre1g in row
            ' two, and chiffre4h with chiffre1b in row three. Each row uses the same per-operation
            ' ordering as path one.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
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
                ' Rows with no neighbour are marked with "/" and their result boxes disabled, as
                ' in path one.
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
                ' The multiplier labels follow the same rule as in path one: rows three to six
                ' change only when their pair exists.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If


        End If

        ' Path three runs only when neither side anchor matched. It places the piece directly
        ' above an anchor, joining through the anchor's "h" side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 shifts the target to one row above the candidate. For
                                ' example, a candidate at Top 253, Left 100 and a drop at Top 195,
                                ' Left 104 give 195 - 253 + 53 = -5 and a Left difference of 4, so
                                ' the test passes.
                                If (triangle50_1.Top - ctrl.Top + 53 <= 10 And triangle50_1.Top - ctrl.Top + 53 >= -10) And (triangle50_1.Left - ctrl.Left <= 10 And triangle50_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps exactly 53 pixels above the anchor so
                                        ' that the neighbour passes below can use exact equality.
                                        triangle50_1.Top = ctrl.Top - 53
                                        triangle50_1.Left = ctrl.Left
                                        triangle50_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly one slot to the left and reads its "d" code. A
            ' match is kept in chiffre3d for the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_1.Left - 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed piece exactly one slot to the right with "g" code 3 or 4. A match
            ' sets trd3 and stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle50_1.Left + 30 = ctrl3.Left And triangle50_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rule as in the other paths, applied to the position found in this path.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                    triangle50_1.Enabled = True
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    triangle50_1.Enabled = True
                                    Exit Sub

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' calcul3 pairs the anchor's chiffre2h with chiffre1b in row one and chiffre3d with
            ' chiffre1g in row two. The ordering and sign follow operation as in the other paths.
            If trg3 = 1 Then
                calcul3 = New calculseul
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
                ' Rows with no neighbour are marked with "/" and their result boxes disabled, as
                ' in the other paths.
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
                ' Same multiplier-label rule as in the other paths.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The counter is reached only when no Exit Sub fired, so it counts drops that snapped and
        ' passed every neighbour and overlap check. The number is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no path found an anchor, the piece returns to triangle50_2's position. It was never
        ' disabled in this case, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_1.Top = triangle50_2.Top
            triangle50_1.Left = triangle50_2.Left
        End If

    End Sub

End Class
