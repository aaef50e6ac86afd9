' Snaps the draggable piece triangle3_5 onto the board in Panel1 when a mouse button is released,
' and builds an arithmetic exercise from the numbers on the sides it touches. A right-click swaps
' it for triangle3_6. Otherwise three placements are tried in turn, each against a fixed
' even-numbered piece: to its right, to its left, then 53 px above it. Each later placement runs
' only when the earlier ones did not snap. Colours come from couleur_triangle and side numbers
' from chiffrage, both passed through shared fields. After a snap, the other neighbours in that
' layout are checked, a clash with a fixed odd-numbered piece undoes the drop, and a calculseul
' form is filled using the global operation code; failures send the piece back to triangle3_2's
' position, and successes bump compteurtriangle.
Imports AxTransPicture
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Everything this handler reads or writes apart from e lives outside the method: flags, digit
    ''' fields, colour codes, operation and the counter. Its result is therefore the state it leaves
    ''' behind plus, at most, one calculseul form.
    ''' </summary>
    Private Sub triangle3_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_5.MouseUpEvent


        ' At most one of these forms is created per release. The second placement block runs only
        ' when trg1 is 0, and the third only when trg1 and trg2 are both 0.
        Dim cal, calc1, calc2 As calculseul


        ' A right-button release hides this piece and brings triangle3_6 to the front in its
        ' place. The rest of the handler does not run for triangle3_5 afterwards.
        If (e.button = 2) Then
            triangle3_5.Visible = False
            triangle3_6.Visible = True
            triangle3_6.BringToFront()
            Exit Sub
        End If

        ' Button 1 clears _mouseDown. Buttons other than 1 and 2 skip this line but still go
        ' through all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release. trg1, trg2 and trg3 record which placement
        ' snapped the piece, and the trd and trh flags record which extra neighbours were found in
        ' that placement; every later block branches on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's g, d and b sides (6, 1 and 7). In each form row
        ' one of them is the operand set against the number a touching neighbour shows on the
        ' facing side.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1b = 7


        ' First placement: the piece sits to the right of an anchor. Only names triangle1_2 to
        ' triangle61_6 with an even suffix are built, so 183 names are each matched against every
        ' control in Panel1 by a full inner loop.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A piece counts as fixed on the board when it is disabled. The Top test
                        ' rejects anchors whose Top is not above socle1.Top less triangle1_1's
                        ' height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_4 gives coul12_4d; the length 12 simply reaches past the
                            ' end of the name. The d suffix selects the anchor's d-side key, and
                            ' couleur is tested right after couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is 10 px each way around the spot 30 px right of the
                            ' anchor. Example: anchor at Left 100, Top 200 and the piece dropped
                            ' at Left 137, Top 195 gives 137 - 130 = 7 and 195 - 200 = -5, both in
                            ' range, so it snaps to Left 130, Top 200.
                            If triangle3_5.Top - ctrl.Top <= 10 And triangle3_5.Top - ctrl.Top >= -10 _
                            And triangle3_5.Left - (ctrl.Left + 30) <= 10 And triangle3_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' A d side accepts colour codes 2 or 4. Every side test in this
                                ' handler also accepts 4, so a side coloured 4 fits anywhere.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The key is placed in chiffre before chiffrage is called, and
                                    ' the anchor's number is then read from chiffred, the field
                                    ' matching the d suffix. It becomes the first operand of row
                                    ' 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top exactly and uses an exact
                                    ' 30 px Left offset, so the equality tests in the neighbour
                                    ' scans below line up with it.
                                    triangle3_5.Top = ctrl.Top

                                    triangle3_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as fixed. This is also why the
                                    ' odd-suffix overlap scan further down has to exclude this
                                    ' piece by name.
                                    triangle3_5.Enabled = False
                                    trg1 = 1

                                Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                    ' triangle3_2's coordinates serve as this piece's home slot.
                                    ' Leaving here skips the form and the counter entirely.
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next


            Next
        Next

        ' Runs only after a first-placement snap. It looks for a fixed even piece exactly 30 px to
        ' the right at the same Top; no tolerance applies here, so only an exact offset counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' That neighbour's g key must be colour 1 or 4. On a match its
                                ' number goes to chiffre3g for row 2 and trd1 is set.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle3_5.Left + 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                        ' A rejection here has to undo the snap: besides moving
                                        ' the piece home, Enabled is restored, because the first
                                        ' scan already disabled it.
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left

                                        triangle3_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The below-neighbour for the first placement is a fixed even piece exactly 53 px lower at
        ' the same Left. It is checked on its h key (codes 3 or 4), and a match fills chiffre4h
        ' and sets trh1 for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle3_5.Top + 53 = ctrl3.Top And triangle3_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left


                                        triangle3_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over pieces with suffix _1, _3 or _5: if another fixed one sits at exactly
        ' this piece's position, the drop is undone. It runs even when nothing snapped. Leaving
        ' here keeps any flags already set but skips the form and the counter.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because this piece has an odd suffix itself
                            ' and, once disabled by a snap, would otherwise match its own
                            ' position.
                            If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                triangle3_5.Enabled = True
                                triangle3_5.Top = triangle3_2.Top
                                triangle3_5.Left = triangle3_2.Left

                                triangle3_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise for the first placement. operation picks the sign (1 is +, 2 is -, 3
        ' is x, 4 is :). Row 1 pairs the anchor's d number with chiffre1g.
        If trg1 = 1 Then
            cal = New calculseul
            cal.Show()
            If operation = 1 Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the greater value is written first. Example: chiffre2d 3 against
                ' chiffre1g 6 fails the test, so the row reads 6 - 3.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) maps Rnd's range [0, 1) onto [1, 3), so mul is 1 or 2 with
                ' roughly even odds and the two factors appear in random order. Randomize reseeds
                ' from the system timer on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g number with chiffre1d and is filled only when
            ' trd1 is set. When it is not set, the block further down blanks the row.
            If trd1 = 1 Then
                If operation = 1 Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h number with this piece's bottom number
            ' chiffre1b, following the same ordering rules for each operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    cal.chiffre5.Text = chiffre4h
                    cal.chiffre6.Text = chiffre1b
                    cal.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = ":"
                End If
            End If

            ' A missing row shows "/" in both operands and in its result box, and the box is
            ' disabled so it cannot be answered.
            If trd1 = 0 Then
                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total box is disabled as well, leaving row 1 as
            ' the only answer.
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets the prefix nombrechiffre & " x"
            ' (for example 3 gives "3 x"). Only rows that actually have operands receive it.
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " x"
                cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " x"
                    cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " x"
                    cal.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second placement, tried only if the first did not snap: the piece sits to the left of a
        ' fixed even anchor above the socle1 line. It is matched on the anchor's g key with codes
        ' 1 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target is 30 px left of the anchor, within 10 px each way.
                                ' Example: anchor at Left 200, Top 80 and the piece dropped at
                                ' Left 165, Top 84 gives 165 - 170 = -5 and 84 - 80 = 4, so it
                                ' snaps to Left 170, Top 80.
                                If triangle3_5.Top - ctrl.Top <= 10 And triangle3_5.Top - ctrl.Top >= -10 And triangle3_5.Left - (ctrl.Left - 30) <= 10 And triangle3_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_5.Top = ctrl.Top
                                        triangle3_5.Left = ctrl.Left - 30
                                        triangle3_5.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the left-side placement was used.
                                        ' This handler sets it but never clears or reads it.
                                        gauche = 1
                                    Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next


                Next
            Next

            ' Further neighbour for the second placement: a fixed even piece exactly 30 px further
            ' left at the same Top. It is checked on its d key with codes 2 or 4, and a match sets
            ' chiffre3d and trd2 for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle3_5.Left - 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                            ' As in the first placement, a rejection after the
                                            ' snap re-enables the piece along with sending it
                                            ' home, since the scan above had disabled it.
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left

                                            triangle3_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Below-neighbour for the second placement, with the same rule as before: exactly 53
            ' px lower at the same Left, h key, codes 3 or 4. A match fills chiffre4h and sets
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle3_5.Top + 53 = ctrl3.Top And triangle3_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left

                                            triangle3_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as after the first placement, applied to the left-side snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                    triangle3_5.Enabled = True
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left

                                    triangle3_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the second placement. Row 1 pairs the anchor's g number with chiffre1d, row
            ' 2 pairs the left neighbour's d number with chiffre1g, and row 3 is the bottom
            ' pairing as before.
            If trg2 = 1 Then
                calc1 = New calculseul
                calc1.Show()
                If operation = 1 Then
                    calc1.chiffre1.Text = chiffre2g
                    calc1.chiffre2.Text = chiffre1d
                    calc1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The greater-first ordering and the random factor order follow the same rules
                    ' as in the first form.
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = chiffre2g
                        calc1.chiffre2.Text = chiffre1d
                    Else
                        calc1.chiffre1.Text = chiffre1d
                        calc1.chiffre2.Text = chiffre2g
                    End If
                    calc1.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc1.chiffre3.Text = chiffre3d
                        calc1.chiffre4.Text = chiffre1g
                        calc1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d
                        End If
                        calc1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d
                        End If
                        calc1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = chiffre3d
                            calc1.chiffre4.Text = chiffre1g
                        Else
                            calc1.chiffre3.Text = chiffre1g
                            calc1.chiffre4.Text = chiffre3d
                        End If
                        calc1.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Rows without a neighbour are blanked and disabled here, as in the first form.
                If trd2 = 0 Then
                    calc1.chiffre3.Text = "/"
                    calc1.chiffre4.Text = "/"
                    calc1.resultat2.Text = "/"
                    calc1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc1.chiffre5.Text = "/"
                    calc1.chiffre6.Text = "/"
                    calc1.resultat3.Text = "/"
                    calc1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc1.total.Text = "/"
                    calc1.total.Enabled = False
                End If
                ' The nombrechiffre prefixes again go only on rows that were filled.
                If chiffremultiple = 1 Then
                    calc1.m1.Text = nombrechiffre & " x"
                    calc1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc1.m3.Text = nombrechiffre & " x"
                        calc1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc1.m5.Text = nombrechiffre & " x"
                        calc1.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Third placement, tried only when neither side placement snapped: the piece sits above a
        ' fixed even anchor and is matched on the anchor's h key with codes 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 moves the target 53 px above the anchor. Example:
                                ' anchor at Top 300, Left 120 and the piece dropped at Top 250,
                                ' Left 125 gives 250 - 300 + 53 = 3 and 125 - 120 = 5, both within
                                ' 10, so it snaps to Top 247, Left 120.
                                If triangle3_5.Top - ctrl.Top + 53 <= 10 And triangle3_5.Top - ctrl.Top + 53 >= -10 And triangle3_5.Left - ctrl.Left <= 10 And triangle3_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes the first operand of row 1 in this
                                        ' placement's form.
                                        chiffre2h = chiffreh
                                        triangle3_5.Top = ctrl.Top - 53
                                        triangle3_5.Left = ctrl.Left
                                        triangle3_5.Enabled = False
                                        trg3 = 1

                                    Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                        triangle3_5.Top = triangle3_2.Top
                                        triangle3_5.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Side neighbours for the third placement, starting with a fixed even piece exactly 30
            ' px to the left at the same Top. It is checked on its d key (codes 2 or 4), and a
            ' match sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle3_5.Left - 30 = ctrl2.Left And triangle3_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left

                                            triangle3_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next, a fixed even piece exactly 30 px to the right at the same Top, checked on its
            ' g key with codes 1 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle3_5.Left + 30 = ctrl3.Left And triangle3_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else 'si triangle n'est pas de la bonne couleur, il est remis a son emplacement de base
                                            triangle3_5.Top = triangle3_2.Top
                                            triangle3_5.Left = triangle3_2.Left


                                            triangle3_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard, applied to the snap above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_5.Top = ctrl4.Top And triangle3_5.Left = ctrl4.Left And ctrl4.Name <> "triangle3_5" Then
                                    triangle3_5.Enabled = True
                                    triangle3_5.Top = triangle3_2.Top
                                    triangle3_5.Left = triangle3_2.Left

                                    triangle3_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Form for the third placement. Row 1 pairs the anchor's h number (chiffre2h) with
            ' this piece's bottom number chiffre1b; row 2 uses chiffre3d against chiffre1g.
            If trg3 = 1 Then

                calc2 = New calculseul
                calc2.Show()
                ' 1 est oerue plus, 2 est operateur moins

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2h
                    calc2.chiffre2.Text = chiffre1b
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc2.chiffre1.Text = chiffre2h
                        calc2.chiffre2.Text = chiffre1b
                    Else
                        calc2.chiffre1.Text = chiffre1b
                        calc2.chiffre2.Text = chiffre2h
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' As in the other forms, mul decides at random which factor is shown first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2h
                        calc2.chiffre2.Text = chiffre1b
                    Else
                        calc2.chiffre1.Text = chiffre1b
                        calc2.chiffre2.Text = chiffre2h
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc2.chiffre1.Text = chiffre2h
                        calc2.chiffre2.Text = chiffre1b
                    Else
                        calc2.chiffre1.Text = chiffre1b
                        calc2.chiffre2.Text = chiffre2h
                    End If
                    calc2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when trd3 is set; otherwise it is blanked below.
                If trd3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                If trh3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Missing rows are blanked and their boxes disabled, and the total is disabled
                ' when both extra rows are missing.
                If trd3 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' The nombrechiffre prefixes go on filled rows only.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If

        End If

        ' No placement snapped, because no eligible anchor was within range. The piece goes back
        ' to triangle3_2's position and stays enabled, since nothing disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_5.Top = triangle3_2.Top
            triangle3_5.Left = triangle3_2.Left
        End If

        ' Every rejection leaves the handler earlier, so reaching here with a flag set means a
        ' completed drop. The counter rises by one per such drop and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
