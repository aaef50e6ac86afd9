' Handles the release of the draggable triangle picture triangle56_1 inside Panel1, either locking
' it against a disabled even-numbered triangle or sending it back to triangle56_2's coordinates.
' It tries three anchor positions in a fixed order: to the right of an anchor, to its left, then
' above it. Each later attempt runs only when the earlier ones found nothing. Once anchored, it
' looks for further disabled pieces touching the other edges, checking colours through
' couleur_triangle and reading edge numbers through chiffrage, then opens a calculseul form with
' one arithmetic row per touching edge and increments Module2.compteurtriangle. Steps talk only
' through form-level fields (couleur1, couleur, chiffre, the chiffre* values and the tr* flags),
' so each helper call must come right after its input field is set and before its output is read.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle56_1. e.button is compared with the raw values 1
    ''' and 2, and anything that returns early leaves the flags and the calculation form untouched.
    ''' </summary>
    Private Sub triangle56_1_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_1.MouseUpEvent
        ' Button 2 is the right button: triangle56_1 is hidden, and triangle56_2 is shown and
        ' raised above the other controls. Button 1 only clears the drag flag. The snapping below
        ' does not run after a right release.
        If e.button = 2 Then

            triangle56_1.Visible = False
            triangle56_2.Visible = True

            triangle56_2.BringToFront()
            Exit Sub

        End If
        ' Only button 1 clears _mouseDown. A release with any other value except 2, such as the
        ' middle button, still runs all the snapping below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release, so nothing from an earlier drop can decide
        ' this one. trg1, trg2 and trg3 record which anchoring attempt succeeded. The trd and trh
        ' flags with the same digit record whether the second and third neighbours were found for
        ' that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The three edge numbers of this piece are fixed here and become the partner operand in
        ' every row of the calculation form. chiffre1g pairs with the anchor in the first attempt,
        ' chiffre1d with the anchor in the second, and chiffre1b with the anchor in the third and
        ' with every bottom neighbour.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1b = 2

        'test droit en haut

        For a = 1 To 61 Step 1

            ' Only even suffixes are scanned for anchors, so the names run triangle1_2,
            ' triangle1_4, triangle1_6 up to triangle61_6, 183 names in all. Each name is compared
            ' against every control in Panel1, so one full scan costs 183 passes over the control
            ' collection.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Matching by Name means a name with no control behind it simply matches nothing.
                ' The loop has no Exit For, so after a match it keeps walking the remaining
                ' controls and names.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, and its Top must be smaller than socle1.Top
                        ' minus one triangle1_1 height. With socle1.Top at 400 and a height of 53,
                        ' only anchors whose Top is below 347 qualify. The neighbour scans further
                        ' down have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character "triangle" prefix and
                            ' keeps up to 12 characters after it. So "triangle12_4" yields "12_4",
                            ' and couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must already
                            ' hold the name built on the line above. The same set-call-read order
                            ' is repeated in every scan in this handler.
                            couleur_triangle()

                            ' test triangle central et droit en haut

                            If triangle56_1.Top - ctrl.Top <= 10 And triangle56_1.Top - ctrl.Top >= -10 And triangle56_1.Left - (ctrl.Left + 30) <= 10 And triangle56_1.Left - (ctrl.Left + 30) >= -10 Then


                                ' The surrounding test accepts a drop within 10 pixels, both
                                ' vertically and horizontally, of the spot 30 pixels right of the
                                ' anchor. For an anchor at Left 100, Top 50 and a drop at Left
                                ' 137, Top 45, the offsets are 137 - 130 = 7 and 45 - 50 = -5,
                                ' both inside -10..10. Any couleur from 1 to 4 is accepted here.
                                ' Any other value sends the piece back and ends the handler.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre receives the same name that was given to couleur1,
                                    ' and chiffred is read only after chiffrage runs. chiffre2d
                                    ' therefore holds the number read for that anchor's d edge,
                                    ' later paired with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top exactly and puts Left
                                    ' exactly 30 pixels to its right. It then disables
                                    ' triangle56_1, the same state the scans require of every
                                    ' other piece they accept.
                                    triangle56_1.Top = ctrl.Top
                                    triangle56_1.Left = ctrl.Left + 30
                                    triangle56_1.Enabled = False

                                    ' trg1 becomes 1 while the scan continues. A later anchor that
                                    ' also passes the 10-pixel window against the new position
                                    ' would snap the piece again and overwrite chiffre2d.
                                    trg1 = 1

                                Else
                                    ' A colour mismatch returns the piece to triangle56_2's Top
                                    ' and Left and stops at once. No calculation form opens and
                                    ' the counter is not increased.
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

        ' Neighbour checks run only once an anchor has been found. They use exact equality instead
        ' of a window because triangle56_1 now sits exactly on the snapped position.
        If trg1 = 1 Then
            'test gauche en haut

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2
                    ' The neighbour scan reuses the same even-suffix name range as the anchor scan
                    ' but drops the socle1 height limit. Any disabled piece at the right spot
                    ' counts.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For this neighbour the g edge is looked up, so couleur1 ends in
                                ' "g". The value must then be 3 or 4 for the piece to stay.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' test triangle central et gauche en haut

                                If triangle56_1.Left + 30 = ctrl2.Left And triangle56_1.Top = ctrl2.Top Then


                                    ' The enclosing test wants a neighbour whose Left is exactly
                                    ' triangle56_1.Left + 30 with the same Top. If such a piece
                                    ' has a colour other than 3 or 4, the whole drop is undone,
                                    ' including the anchor snap made above.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is kept for the second row of the calculation
                                        ' form, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' Enabled is set back to True because the snap above
                                        ' disabled the piece. Without this it would sit at the
                                        ' return position in the disabled state.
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

        If trg1 = 1 Then
            'test triangle central et bas a gauche en haut

            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    ' The piece below must have a Top exactly 53 greater and the same Left. For
                    ' triangle56_1 at Top 100, only a disabled piece at Top 153 qualifies. Its h
                    ' colour must be 2 or 4.
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                'test triangle central et bas a gauche en haut

                                If triangle56_1.Top + 53 = ctrl3.Top And triangle56_1.Left = ctrl3.Left Then


                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the single field used for the bottom
                                        ' neighbour by the first two attempts. The third row of
                                        ' the form pairs it with chiffre1b.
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

        For h = 1 To 61 Step 1
            ' The overlap check scans the odd suffixes 1, 3 and 5 for triangle1 to triangle61,
            ' again 183 names. A disabled one at exactly triangle56_1's Top and Left means the
            ' spot is already taken.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' triangle56_1 itself has an odd suffix and is disabled after a snap,
                            ' so it is excluded by name. Without that exclusion it would always
                            ' match its own position and every drop would be cancelled. When
                            ' nothing has snapped, the comparison uses the position where the
                            ' piece was dropped.
                            If triangle56_1.Top = ctrl4.Top And triangle56_1.Left = ctrl4.Left And ctrl4.Name <> "triangle56_1" Then

                                ' An occupied spot cancels the drop even after an anchor was
                                ' accepted. The piece is re-enabled and moved back, and the exit
                                ' skips both the calculation form and the counter.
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

        If trg1 = 1 Then
            ' Each successful attempt creates and shows its own calculseul instance, held only in
            ' the local cacul. Its labels are filled after Show, so they are written on a form
            ' that is already visible.
            Dim cacul As New calculseul
            cacul.Show()

            ' Every attempt that opens a calculation form also starts Timer2 and writes "1" into
            ' valide, in the same order.
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation selects the sign for every row: 1 adds, 2 subtracts, 3 multiplies and 4
            ' divides, shown as ":". For 2 and 4 the larger value goes first. With chiffre2d = 5
            ' and chiffre1g = 3 the row reads 5 - 3, and with chiffre2d = 2 it reads 3 - 2. Any
            ' other operation value leaves the first row as the form created it.
            If operation = 1 Then
                cacul.chiffre1.Text = chiffre2d
                cacul.chiffre2.Text = chiffre1g
                cacul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    cacul.chiffre1.Text = chiffre2d
                    cacul.chiffre2.Text = chiffre1g
                Else
                    cacul.chiffre1.Text = chiffre1g
                    cacul.chiffre2.Text = chiffre2d
                End If
                cacul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Because Rnd returns a value from 0
                ' up to but not including 1, Int(2 * Rnd() + 1) is always 1 or 2. For example, 0.3
                ' gives Int(1.6) = 1 and 0.8 gives Int(2.6) = 2. The result only swaps the order
                ' of the two factors.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    cacul.chiffre1.Text = chiffre2d
                    cacul.chiffre2.Text = chiffre1g
                Else
                    cacul.chiffre1.Text = chiffre1g
                    cacul.chiffre2.Text = chiffre2d
                End If
                cacul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cacul.chiffre1.Text = chiffre2d
                    cacul.chiffre2.Text = chiffre1g
                Else
                    cacul.chiffre1.Text = chiffre1g
                    cacul.chiffre2.Text = chiffre2d
                End If
                cacul.signe1.Text = ":"
            End If

            ' The second and third rows are filled only when their neighbour flag is set. They
            ' apply the same per-operation rules with their own pair: chiffre3g with chiffre1d
            ' here, and chiffre4h with chiffre1b below.
            If trd1 = 1 Then
                If operation = 1 Then
                    cacul.chiffre3.Text = chiffre3g
                    cacul.chiffre4.Text = chiffre1d
                    cacul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        cacul.chiffre3.Text = chiffre3g
                        cacul.chiffre4.Text = chiffre1d
                    Else
                        cacul.chiffre3.Text = chiffre1d
                        cacul.chiffre4.Text = chiffre3g
                    End If
                    cacul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cacul.chiffre3.Text = chiffre3g
                        cacul.chiffre4.Text = chiffre1d
                    Else
                        cacul.chiffre3.Text = chiffre1d
                        cacul.chiffre4.Text = chiffre3g
                    End If
                    cacul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        cacul.chiffre3.Text = chiffre3g
                        cacul.chiffre4.Text = chiffre1d
                    Else
                        cacul.chiffre3.Text = chiffre1d
                        cacul.chiffre4.Text = chiffre3g
                    End If
                    cacul.signe2.Text = ":"
                End If

            End If
            If trh1 = 1 Then
                If operation = 1 Then
                        cacul.chiffre5.Text = chiffre4h
                        cacul.chiffre6.Text = chiffre1b
                        cacul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Equal values fall to the Else branch, so chiffre1b is written first.
                        ' Only a strictly greater chiffre4h leads the row.
                        If chiffre4h > chiffre1b Then
                        cacul.chiffre5.Text = chiffre4h
                        cacul.chiffre6.Text = chiffre1b
                    Else
                        cacul.chiffre5.Text = chiffre1b
                        cacul.chiffre6.Text = chiffre4h
                    End If
                        cacul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cacul.chiffre5.Text = chiffre4h
                        cacul.chiffre6.Text = chiffre1b
                    Else
                        cacul.chiffre5.Text = chiffre1b
                        cacul.chiffre6.Text = chiffre4h
                    End If
                        cacul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                        cacul.chiffre5.Text = chiffre4h
                        cacul.chiffre6.Text = chiffre1b
                    Else
                        cacul.chiffre5.Text = chiffre1b
                        cacul.chiffre6.Text = chiffre4h
                    End If
                        cacul.signe3.Text = ":"
                    End If

            End If

            ' A row with no neighbour gets "/" in both operands and its result. Its result box is
            ' disabled so nothing can be entered there.
            If trd1 = 0 Then
                cacul.chiffre3.Text = "/"
                cacul.chiffre4.Text = "/"
                cacul.resultat2.Text = "/"
                cacul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cacul.chiffre5.Text = "/"
                cacul.chiffre6.Text = "/"
                cacul.resultat3.Text = "/"
                cacul.resultat3.Enabled = False
            End If

            ' When only the anchor row is in use, total is also set to "/" and disabled. With at
            ' least one extra row it keeps whatever the form set up.
            If trd1 = 0 And trh1 = 0 Then
                cacul.total.Text = "/"
                cacul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of the anchor row, and of any used
            ' extra row, get nombrechiffre followed by " x". Labels of rows marked "/" are left
            ' alone.
            If chiffremultiple = 1 Then
                cacul.m1.Text = nombrechiffre & " x"
                cacul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    cacul.m3.Text = nombrechiffre & " x"
                    cacul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    cacul.m5.Text = nombrechiffre & " x"
                    cacul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The second attempt runs only when the first found no anchor. The piece is placed 30
        ' pixels left of an anchor and the anchor's g colour must be 3 or 4. For an anchor at Left
        ' 200 and a drop at Left 165, 165 - 170 = -5 is inside the window, so Left becomes 170.
        If trg1 = 0 Then

            'test triangle central et gauche en haut

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The name is built exactly as in the first attempt, but with the
                                ' g suffix, because this time the anchor's g edge touches the
                                ' piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle56_1.Top - ctrl.Top <= 10 And triangle56_1.Top - ctrl.Top >= -10 And triangle56_1.Left - (ctrl.Left - 30) <= 10 And triangle56_1.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor value for this attempt and is
                                        ' paired with chiffre1d in the first row.
                                        chiffre2g = chiffreg
                                        triangle56_1.Top = ctrl.Top
                                        triangle56_1.Left = ctrl.Left - 30
                                        triangle56_1.Enabled = False

                                        ' Only this attempt sets gauche, and unlike the tr flags
                                        ' the handler does not clear it at the start.
                                        trg2 = 1
                                        gauche = 1
                                    Else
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

            ' With the piece now left of the anchor, the second neighbour is looked for on the
            ' opposite side. Its Left must be exactly triangle56_1.Left - 30 with the same Top.
            If trg2 = 1 Then
            'test central et droit en haut

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()

                                ' test triangle central et droit en haut

                                If triangle56_1.Left - 30 = ctrl2.Left And triangle56_1.Top = ctrl2.Top Then
                                    ' Any colour from 1 to 4 keeps a d-edge neighbour, the same
                                    ' range used for the first attempt's anchor. chiffre3d is
                                    ' later paired with chiffre1g.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd2 = 1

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

        End if

        ' The bottom check repeats the first attempt's rule: Top exactly 53 greater, same Left,
        ' colour 2 or 4. The value goes into chiffre4h and the flag into trh2.
        If trg2 = 1 Then
            'test central et bas en haut

            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' test triangle bas et central en haut

                                If triangle56_1.Top + 53 = ctrl3.Top And triangle56_1.Left = ctrl3.Left Then
                                    ' A bottom neighbour with colour 1 or 3 cancels the drop even
                                    ' though the anchor and side checks already passed.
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

        ' This overlap check sits inside the trg1 = 0 block, so it tests the second attempt's
        ' snapped position, or the dropped position if nothing snapped. It is not repeated after a
        ' first-attempt success.
        For h = 1 To 61 Step 1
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
            ' The rows for this attempt pair chiffre2g with chiffre1d, chiffre3d with chiffre1g,
            ' and chiffre4h with chiffre1b. Otherwise they follow the same operation, "/" and
            ' multiplier rules as the first attempt.
            If trg2 = 1 Then
                Dim cacul As New calculseul
                cacul.Show()

                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    cacul.chiffre1.Text = chiffre2g
                    cacul.chiffre2.Text = chiffre1d
                    cacul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger of chiffre2g and chiffre1d leads. Since chiffre1d
                    ' is 4, an anchor value of 6 gives 6 - 4 and a value of 4 gives 4 - 4.
                    If chiffre2g > chiffre1d Then
                        cacul.chiffre1.Text = chiffre2g
                        cacul.chiffre2.Text = chiffre1d
                    Else
                        cacul.chiffre1.Text = chiffre1d
                        cacul.chiffre2.Text = chiffre2g
                    End If
                    cacul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cacul.chiffre1.Text = chiffre2g
                        cacul.chiffre2.Text = chiffre1d
                    Else
                        cacul.chiffre1.Text = chiffre1d
                        cacul.chiffre2.Text = chiffre2g
                    End If
                    cacul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cacul.chiffre1.Text = chiffre2g
                        cacul.chiffre2.Text = chiffre1d
                    Else
                        cacul.chiffre1.Text = chiffre1d
                        cacul.chiffre2.Text = chiffre2g
                    End If
                    cacul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        cacul.chiffre3.Text = chiffre3d
                        cacul.chiffre4.Text = chiffre1g
                        cacul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cacul.chiffre3.Text = chiffre3d
                            cacul.chiffre4.Text = chiffre1g
                        Else
                            cacul.chiffre3.Text = chiffre1g
                            cacul.chiffre4.Text = chiffre3d
                        End If
                        cacul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cacul.chiffre3.Text = chiffre3d
                            cacul.chiffre4.Text = chiffre1g
                        Else
                            cacul.chiffre3.Text = chiffre1g
                            cacul.chiffre4.Text = chiffre3d
                        End If
                        cacul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cacul.chiffre3.Text = chiffre3d
                            cacul.chiffre4.Text = chiffre1g
                        Else
                            cacul.chiffre3.Text = chiffre1g
                            cacul.chiffre4.Text = chiffre3d
                        End If
                        cacul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        cacul.chiffre5.Text = chiffre4h
                        cacul.chiffre6.Text = chiffre1b
                        cacul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cacul.chiffre5.Text = chiffre4h
                            cacul.chiffre6.Text = chiffre1b
                        Else
                            cacul.chiffre5.Text = chiffre1b
                            cacul.chiffre6.Text = chiffre4h
                        End If
                        cacul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cacul.chiffre5.Text = chiffre4h
                            cacul.chiffre6.Text = chiffre1b
                        Else
                            cacul.chiffre5.Text = chiffre1b
                            cacul.chiffre6.Text = chiffre4h
                        End If
                        cacul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cacul.chiffre5.Text = chiffre4h
                            cacul.chiffre6.Text = chiffre1b
                        Else
                            cacul.chiffre5.Text = chiffre1b
                            cacul.chiffre6.Text = chiffre4h
                        End If
                        cacul.signe3.Text = ":"
                    End If
                End If

                ' Missing neighbours in this attempt blank their rows exactly as in the first
                ' attempt, using trd2 and trh2.
                If trd2 = 0 Then
                    cacul.chiffre3.Text = "/"
                    cacul.chiffre4.Text = "/"
                    cacul.resultat2.Text = "/"
                    cacul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cacul.chiffre5.Text = "/"
                    cacul.chiffre6.Text = "/"
                    cacul.resultat3.Text = "/"
                    cacul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    cacul.total.Text = "/"
                    cacul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    cacul.m1.Text = nombrechiffre & " x"
                    cacul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        cacul.m3.Text = nombrechiffre & " x"
                        cacul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        cacul.m5.Text = nombrechiffre & " x"
                        cacul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' The third attempt runs only when neither side anchor was found. The piece goes directly
        ' above an anchor, 53 pixels higher at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Top - ctrl.Top + 53 measures how far the drop is from 53 pixels
                                ' above the anchor. For an anchor at Top 200 and a drop at Top
                                ' 150, the result is 3, inside the window, so Top becomes 147.
                                ' Left must be within 10 pixels of the anchor's Left.
                                If triangle56_1.Top - ctrl.Top + 53 <= 10 And triangle56_1.Top - ctrl.Top + 53 >= -10 And triangle56_1.Left - ctrl.Left <= 10 And triangle56_1.Left - ctrl.Left >= -10 Then


                                    ' The anchor's h colour must be 2 or 4. Its number becomes
                                    ' chiffre2h, which the first row pairs with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Subtracting 53 places the piece exactly one row above
                                        ' the anchor, using the same 53-pixel row spacing the
                                        ' bottom-neighbour checks use.
                                        triangle56_1.Top = ctrl.Top - 53
                                        triangle56_1.Left = ctrl.Left
                                        triangle56_1.Enabled = False

                                        trg3 = 1
                                    Else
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

            If trg3 = 1 Then
                'test central et droit en haut

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' A neighbour whose Left is exactly 30 smaller with the same
                                    ' Top is read on its d edge. Any colour from 1 to 4 keeps it,
                                    ' storing chiffre3d and setting trd3.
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
            'si central et gauche
            If trg3 = 1 Then
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    ' The piece on the other side must be exactly 30 pixels to the
                                    ' right with the same Top. Its g colour must be 3 or 4,
                                    ' otherwise the drop is cancelled.
                                    If triangle56_1.Left + 30 = ctrl3.Left And triangle56_1.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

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

        ' The overlap check runs once more, this time for the position chosen by the third
        ' attempt, with the same self-exclusion by name.
        For h = 1 To 61 Step 1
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

            ' The rows for this attempt pair chiffre2h with chiffre1b first, then chiffre3d with
            ' chiffre1g when trd3 is set. They follow the same sign, ordering and coin-flip rules
            ' as the earlier attempts.
            If trg3 = 1 Then
                Dim cacul As New calculseul
                cacul.Show()

                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    cacul.chiffre1.Text = chiffre2h
                    cacul.chiffre2.Text = chiffre1b
                    cacul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1b fixed at 2, an anchor value of 7 gives 7 - 2 for subtraction.
                    ' A value of 2 or less puts chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        cacul.chiffre1.Text = chiffre2h
                        cacul.chiffre2.Text = chiffre1b
                    Else
                        cacul.chiffre1.Text = chiffre1b
                        cacul.chiffre2.Text = chiffre2h
                    End If
                    cacul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cacul.chiffre1.Text = chiffre2h
                        cacul.chiffre2.Text = chiffre1b
                    Else
                        cacul.chiffre1.Text = chiffre1b
                        cacul.chiffre2.Text = chiffre2h
                    End If
                    cacul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cacul.chiffre1.Text = chiffre2h
                        cacul.chiffre2.Text = chiffre1b
                    Else
                        cacul.chiffre1.Text = chiffre1b
                        cacul.chiffre2.Text = chiffre2h
                    End If
                    cacul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        cacul.chiffre3.Text = chiffre3d
                        cacul.chiffre4.Text = chiffre1g
                        cacul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cacul.chiffre3.Text = chiffre3d
                            cacul.chiffre4.Text = chiffre1g
                        Else
                            cacul.chiffre3.Text = chiffre1g
                            cacul.chiffre4.Text = chiffre3d
                        End If
                        cacul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cacul.chiffre3.Text = chiffre3d
                            cacul.chiffre4.Text = chiffre1g
                        Else
                            cacul.chiffre3.Text = chiffre1g
                            cacul.chiffre4.Text = chiffre3d
                        End If
                        cacul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cacul.chiffre3.Text = chiffre3d
                            cacul.chiffre4.Text = chiffre1g
                        Else
                            cacul.chiffre3.Text = chiffre1g
                            cacul.chiffre4.Text = chiffre3d
                        End If
                        cacul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        cacul.chiffre5.Text = chiffre4h
                        cacul.chiffre6.Text = chiffre1b
                        cacul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cacul.chiffre5.Text = chiffre4h
                            cacul.chiffre6.Text = chiffre1b
                        Else
                            cacul.chiffre5.Text = chiffre1b
                            cacul.chiffre6.Text = chiffre4h
                        End If
                        cacul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cacul.chiffre5.Text = chiffre4h
                            cacul.chiffre6.Text = chiffre1b
                        Else
                            cacul.chiffre5.Text = chiffre1b
                            cacul.chiffre6.Text = chiffre4h
                        End If
                        cacul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cacul.chiffre5.Text = chiffre4h
                            cacul.chiffre6.Text = chiffre1b
                        Else
                            cacul.chiffre5.Text = chiffre1b
                            cacul.chiffre6.Text = chiffre4h
                        End If
                        cacul.signe3.Text = ":"
                    End If
                End If

            ' Unused rows of the third attempt are blanked and disabled by the same "/" rule.
            If trd3 = 0 Then
                cacul.chiffre3.Text = "/"
                cacul.chiffre4.Text = "/"
                cacul.resultat2.Text = "/"
                cacul.resultat2.Enabled = False
            End If
            If trh3 = 0 Then
                cacul.chiffre5.Text = "/"
                cacul.chiffre6.Text = "/"
                cacul.resultat3.Text = "/"
                cacul.resultat3.Enabled = False
            End If

            If trd3 = 0 And trh3 = 0 Then
                cacul.total.Text = "/"
                cacul.total.Enabled = False
            End If

            ' The nombrechiffre prefix is applied to the first row and to any extra row whose flag
            ' is set, as in the other attempts.
            If chiffremultiple = 1 Then
                cacul.m1.Text = nombrechiffre & " x"
                cacul.m2.Text = nombrechiffre & " x"

                If trd3 = 1 Then
                    cacul.m3.Text = nombrechiffre & " x"
                    cacul.m4.Text = nombrechiffre & " x"
                End If

                If trh3 = 1 Then
                    cacul.m5.Text = nombrechiffre & " x"
                    cacul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        End If



            ' The shared counter goes up once per drop that kept an anchor, whichever attempt
            ' found it. Drops that exited early never reach this line. The new value is written
            ' into compteur.Text.
            If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            Module2.compteurtriangle = Module2.compteurtriangle + 1
            compteur.Text = Module2.compteurtriangle

        End If


        ' When no attempt found an anchor in range, the piece moves back to triangle56_2's
        ' position. Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_1.Top = triangle56_2.Top
            triangle56_1.Left = triangle56_2.Left

        End If

    End Sub

End Class
