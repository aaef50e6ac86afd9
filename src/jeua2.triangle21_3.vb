' Handles the release of a drag on piece triangle21_3. It tries to snap the piece next to an
' already placed piece and, when it snaps, opens a calculseul form holding the sums that the
' touching sides make. Three passes run in a fixed order, and each runs only if the earlier ones
' snapped nothing: first an anchor on the left, then on the right, then below. Each pass snaps to
' an anchor within 10 units, checks exact-position neighbours on the other sides, rejects a spot
' already held by a placed odd-suffix piece, and only then fills the form. The steps share form
' fields: a side name is put in couleur1 or chiffre, couleur_triangle or chiffrage is called, and
' couleur, chiffred, chiffreg or chiffreh is read back.
Imports System.Math
Imports AxTransPicture.__TransPictureCtl_MouseDownEvent
Imports AxTransPicture.__TransPictureCtl_MouseMoveEvent
Imports AxTransPicture.__TransPictureCtl_MouseUpEvent
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every failure path (a colour clash or an occupied spot) puts the piece back at
    ''' triangle21_2's position and returns at once. On those paths no form opens and the counter
    ''' does not move, even if a trg flag was already set.
    ''' </summary>
    Private Sub triangle21_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_3.MouseUpEvent
        ' Pass 1 uses calculseul1, pass 2 uses calculseul2 and pass 3 uses calculseul4. Because
        ' pass 2 runs only when trg1 is 0, and pass 3 only when trg1 and trg2 are both 0, one call
        ' opens at most one of these forms.
        Dim calculseul1 As calculseul, calculseul2 As calculseul, calculseul4 As calculseul

        ' A right click does no placement. It hides this piece, shows triangle21_4 in front of the
        ' other controls, and skips all the flag resets below.
        If e.button = vbRightButton Then
            triangle21_3.Visible = False
            triangle21_4.Visible = True
            triangle21_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the shared _mouseDown flag. Any button other than the right
        ' one still goes through the whole placement logic.
        If e.button = vbLeftButton Then _mouseDown = False
        ' The trg, trd and trh flags are 0/1 markers, with the trailing digit naming the pass (1
        ' left anchor, 2 right anchor, 3 lower anchor). trg means the anchor snapped, trd means a
        ' side neighbour matched, and trh means a neighbour below matched. They must be cleared on
        ' every call because the form-filling blocks test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side values: left 2, right 5, bottom 7. Each is paired with
        ' the touching side of a neighbour, so a left anchor's right value goes with 2, a right
        ' neighbour's left value goes with 5, and a lower piece's value goes with 7.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1b = 7
        ' a, b, c, d, f, g, h and i are shared counters, not locals, so each loop resets its
        ' counter before use.
        a = 1

        ' The outer loop runs a from 1 to 61 and the inner loop runs b over 2, 4 and 6. That gives
        ' 183 names, and each one is compared against every control in Panel1. Only even-suffix
        ' pieces can serve as anchors or neighbours in these scans.
        Do While a <= 61
            b = 2
            Do While b <= 6
                ' For example, a = 14 and b = 2 build "triangle14_2". Names with no matching
                ' control simply match nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, since this handler disables
                        ' triangle21_3 itself when it snaps. Candidates whose Top is not above
                        ' socle1.Top minus triangle1_1.Height are ignored as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is 8 characters long, so Mid from position 9 returns the
                            ' suffix. For example, "triangle14_2" gives "14_2", and couleur1
                            ' becomes "coul14_2d", meaning that piece's right side. The length 12
                            ' is only an upper bound.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate, before the
                            ' distance test. Only the couleur value it leaves for the control that
                            ' passes the test below is used.
                            couleur_triangle()
                            ' The piece snaps when it lies within 10 units, in both axes, of the
                            ' spot 30 to the right of the candidate. For example, with the
                            ' candidate at Top 100 and Left 200, a drop at Top 105 and Left 236
                            ' gives offsets 5 and 6, so it snaps to Top 100, Left 230.
                            If triangle21_3.Top - ctrl.Top <= 10 And triangle21_3.Top - ctrl.Top >= -10 And triangle21_3.Left - (ctrl.Left + 30) <= 10 And triangle21_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a right side, colour codes 1 and 4 are accepted. Code 4 is
                                ' accepted on every side in this handler. Any other code sends the
                                ' piece home and ends the call, even if a later candidate would
                                ' have fitted.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with the same side name, and its result
                                    ' is read from chiffred and kept in chiffre2d for row one of
                                    ' the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and overlap checks below use exact equality, not the 10-unit
                                    ' tolerance.
                                    triangle21_3.Top = ctrl.Top
                                    triangle21_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for the scans other
                                    ' pieces run. The failure paths further down set Enabled back
                                    ' to True.
                                    triangle21_3.Enabled = False
                                    trg1 = 1

                                Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                ' b steps by 2, so only the even suffixes 2, 4 and 6 are visited.
                b = b + 2
            Loop
            a = a + 1
        Loop
        ' With a left anchor in place, this looks for a placed piece exactly 30 to the right at
        ' the same Top. Its left side ("g") must carry colour 2 or 4.
        If trg1 = 1 Then
            c = 1
            Do While c <= 61
                d = 2
                Do While d <= 6
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match only. After snapping to Left 230, a neighbour must
                                ' sit at Left 260 and the same Top, and a piece at 261 is ignored.
                                If triangle21_3.Left + 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                    ' A wrong colour undoes the snap: the piece goes back to
                                    ' triangle21_2's position and is re-enabled so it can be
                                    ' dragged again.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left value goes into chiffre3g, and trd1
                                        ' turns on row two of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : triangle21_3.Enabled = True : Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If
        ' This checks for a placed piece exactly 53 below at the same Left. Its "h" side must
        ' carry colour 3 or 4, and its value fills row three.
        If trg1 = 1 Then
            f = 1
            Do While f <= 61
                g = 2
                Do While g <= 6
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, with the piece at Top 100 and Left 230, a neighbour
                                ' must be at exactly Top 153 and Left 230.
                                If triangle21_3.Top + 53 = ctrl3.Top And triangle21_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : triangle21_3.Enabled = True : Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If

        ' The overlap check runs whether or not pass 1 snapped, and scans the odd suffixes 1, 3
        ' and 5, the same family as triangle21_3 itself, which is excluded by name.
        h = 1
        Do While h <= 61
            i = 1
            Do While i <= 5
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' If another placed piece already has exactly this position, the piece
                            ' goes home and the handler returns before the form is built or the
                            ' counter is incremented.
                            If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                triangle21_3.Enabled = True
                                triangle21_3.Top = triangle21_2.Top
                                triangle21_3.Left = triangle21_2.Left
                                triangle21_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
                ' i steps 1, 3, 5, the odd suffixes that the even-only anchor scans above never
                ' visit.
                i = i + 2
            Loop
            h = h + 1
        Loop
        ' Form building happens only after the anchor, neighbour and overlap checks have all
        ' passed.
        If trg1 = 1 Then


            ' A new calculseul form is created and shown on each successful placement, and its
            ' fields are filled after Show.
            calculseul1 = New calculseul
            calculseul1.Show()
            ' operation selects the sign for each row: 1 gives "+", 2 gives "-", 3 gives "x" and 4
            ' gives ":". Row one pairs the left anchor's right value (chiffre2d) with this piece's
            ' left value 2.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger operand by the > comparison goes first. With
                ' chiffre2d = 3 and chiffre1g = 2 the row reads 3 - 2, and with chiffre2d = 1 it
                ' reads 2 - 1.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int gives 1 or 2, which picks the operand order at random.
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
                ' Division uses the same larger-first ordering as subtraction, so the first
                ' operand is never the smaller of the two by this comparison.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row two pairs the right neighbour's left value with this piece's right value 5, and
            ' is filled only when that neighbour matched.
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

            ' Row three pairs the value of the piece below with this piece's bottom value 7, and
            ' is filled only when that piece matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If
            ' A row with no matching neighbour is shown as "/" and its answer box is disabled, so
            ' only the rows that exist can be answered.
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
            ' When neither optional row exists, the total box is also filled with "/" and
            ' disabled, leaving just row one.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the labels beside each filled operand show nombrechiffre
            ' followed by " x". Labels for missing rows are left unchanged.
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

        ' Pass 2 runs only when pass 1 found no anchor. It tries placing the piece to the left of
        ' a placed candidate, so the anchor is on the right.
        If trg1 = 0 Then
            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The anchor rules match pass 1: the candidate must be disabled and
                            ' above socle1.Top minus triangle1_1.Height. This time the candidate's
                            ' left side ("g") is read.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 to the left of the candidate. With the
                                ' candidate at Left 200 and Top 100, a drop at Left 165 and Top 96
                                ' gives offsets -5 and -4, so it snaps to Left 170, Top 100.
                                If triangle21_3.Top - ctrl.Top <= 10 And triangle21_3.Top - ctrl.Top >= -10 And triangle21_3.Left - (ctrl.Left - 30) <= 10 And triangle21_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A left side accepts colour codes 2 or 4. The anchor's value
                                    ' goes into chiffre2g, to pair with this piece's right value
                                    ' 5.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_3.Top = ctrl.Top
                                        triangle21_3.Left = ctrl.Left - 30
                                        triangle21_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, when the piece has snapped
                                        ' with its anchor on the right.
                                        gauche = 1
                                    Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' The anchor is now on the right, so the other side to test is the left. This looks
            ' for a placed piece exactly 30 to the left whose right side ("d") carries colour 1 or
            ' 4.
            If trg2 = 1 Then
                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, after snapping to Left 170, a left neighbour
                                    ' must be at exactly Left 140 and the same Top.
                                    If triangle21_3.Left - 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The left neighbour's right value goes into chiffre3d
                                            ' and is paired with this piece's left value 2 in row
                                            ' two.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : triangle21_3.Enabled = True : Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' The check below is the same as in pass 1: exactly 53 lower, same Left, colour 3 or
            ' 4. Its value is stored in chiffre4h and trh2 is set.
            If trg2 = 1 Then
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_3.Top + 53 = ctrl3.Top And triangle21_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : triangle21_3.Enabled = True : Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If
            ' The same overlap check as in pass 1. It runs whether or not pass 2 snapped, and
            ' rejects a spot already held by another placed odd-suffix piece.
            h = 1
            Do While h <= 61
                i = 1
                Do While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                    triangle21_3.Enabled = True
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    triangle21_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' The layout is the same as pass 1's form, but row one here pairs chiffre2g (the right
            ' anchor) with chiffre1d, this piece's right value 5.
            If trg2 = 1 Then


                calculseul2 = New calculseul
                calculseul2.Show()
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
                ' Row two pairs the left neighbour's value chiffre3d with this piece's left value
                ' 2.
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

                ' Row three is built exactly as in pass 1, from chiffre4h and the bottom value 7.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If

                End If
                ' Rows whose neighbour was not found are marked with "/" and locked, as in pass 1.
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
        ' Pass 3 runs only when neither side anchor was found. It tries to seat the piece directly
        ' on top of a placed candidate, reading that candidate's "h" side.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression is the piece's Top minus (candidate Top - 53).
                                ' With the candidate at Top 200, a drop at Top 150 gives 150 - 200
                                ' + 53 = 3, which is within 10, and the piece snaps to Top 147.
                                If triangle21_3.Top - ctrl.Top + 53 <= 10 And triangle21_3.Top - ctrl.Top + 53 >= -10 And triangle21_3.Left - ctrl.Left <= 10 And triangle21_3.Left - ctrl.Left >= -10 Then
                                    ' Colour codes 3 or 4 are accepted for this side. The lower
                                    ' piece's value goes into chiffre2h, to pair with this piece's
                                    ' bottom value 7.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle21_3.Top = ctrl.Top - 53
                                        triangle21_3.Left = ctrl.Left
                                        triangle21_3.Enabled = False
                                        trg3 = 1
                                    Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' With the anchor below, this checks the left side: a placed piece exactly 30 to the
            ' left whose right side ("d") carries colour 1 or 4. A match sets chiffre3d and trd3.
            If trg3 = 1 Then
                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_3.Left - 30 = ctrl2.Left And triangle21_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : triangle21_3.Enabled = True : Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' This then checks the right side: a placed piece exactly 30 to the right whose left
            ' side ("g") carries colour 2 or 4. A match also sets trd3, the same flag as the
            ' left-side match.
            If trg3 = 1 Then
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_3.Left + 30 = ctrl3.Left And triangle21_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' The right neighbour's value is stored in chiffre3g,
                                            ' but the pass-3 form reads chiffre3d for row two.
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else : triangle21_3.Top = triangle21_2.Top : triangle21_3.Left = triangle21_2.Left : triangle21_3.Enabled = True : Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' The same overlap check as in the other passes, run after the pass-3 snap.
            h = 1
            Do While h <= 61
                i = 1
                Do While i <= 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_3.Top = ctrl4.Top And triangle21_3.Left = ctrl4.Left And ctrl4.Name <> "triangle21_3" Then
                                    triangle21_3.Enabled = True
                                    triangle21_3.Top = triangle21_2.Top
                                    triangle21_3.Left = triangle21_2.Left
                                    triangle21_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' The form for pass 3 is created only if a lower anchor snapped and no overlap was
            ' found.
            If trg3 = 1 Then


                calculseul4 = New calculseul
                calculseul4.Show()
                ' Row one pairs the lower piece's value chiffre2h with this piece's bottom value
                ' 7.
                If operation = 1 Then
                    calculseul4.chiffre1.Text = chiffre2h
                    calculseul4.chiffre2.Text = chiffre1b
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul4.chiffre1.Text = chiffre2h
                        calculseul4.chiffre2.Text = chiffre1b
                    Else
                        calculseul4.chiffre1.Text = chiffre1b
                        calculseul4.chiffre2.Text = chiffre2h
                    End If
                    calculseul4.signe1.Text = ":"
                End If
                ' Row two pairs chiffre3d with this piece's left value 2, whichever side check set
                ' trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If

                ' Nothing in this handler sets trh3 to 1, so this block is skipped here. The trh3
                ' = 0 block below fills row three with slashes.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4h
                        calculseul4.chiffre6.Text = chiffre1b
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul4.chiffre5.Text = chiffre4h
                            calculseul4.chiffre6.Text = chiffre1b
                        Else
                            calculseul4.chiffre5.Text = chiffre1b
                            calculseul4.chiffre6.Text = chiffre4h
                        End If
                        calculseul4.signe3.Text = ":"
                    End If

                End If
                ' Unmatched rows are marked with "/" and disabled, the same rule the other two
                ' forms follow.
                If trd3 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If
        ' The counter goes up by one only on a successful snap that reached this point. The early
        ' Exit Sub paths never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no pass found an anchor, the piece returns to triangle21_2's position. It was never
        ' disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_3.Top = triangle21_2.Top
            triangle21_3.Left = triangle21_2.Left
        End If
    End Sub


End Class
