' Handles the mouse-up that ends a drag of the triangle47_1 piece on Panel1. It tries to snap the
' piece against a placed piece and, on success, opens a calculseul form whose rows are built from
' the values of the touching sides. Three snap attempts run in order: piece to the right of an
' anchor, piece to its left, then piece above it. A later attempt runs only when the earlier ones
' found no anchor in range, and after a snap, exact-offset scans pick up extra neighbours whose
' colours must also be allowed, or the piece goes back to triangle47_2's position. The handler
' shares class-level fields with other code: it resets the trg/trd/trh flags at entry, and it sets
' couleur1 or chiffre before each couleur_triangle or chiffrage call, then reads couleur or the
' chiffred/chiffreg/chiffreh results right after.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path through this handler either leaves triangle47_1 snapped and disabled, or moves it
    ''' back onto triangle47_2's Top/Left, or ends at the right-click branch. Only paths that reach
    ''' the end of the method can increment compteur, so an Exit Sub on a rejected colour or on an
    ''' overlap never counts the drop.
    ''' </summary>
    Private Sub triangle47_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_1.MouseUpEvent
        ' A right-click shows triangle47_2 in front instead. The placement checks below do not run
        ' for triangle47_1; triangle47_2's position is its return spot throughout.
        If e.button = 2 Then
            triangle47_1.Visible = False
            triangle47_2.Visible = True
            ' BringToFront raises triangle47_2 above its sibling controls in z-order, so placed
            ' pieces do not cover it once it is shown.
            triangle47_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 still falls
        ' through to the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are class fields shared with earlier drops, so they are cleared on every
        ' pass. Without this, a flag left from a previous placement would open the calculation
        ' form or bump the counter even when nothing is adjacent now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three constants are this piece's own values. chiffre1g is paired with a neighbour
        ' on its left, chiffre1d with one on its right, and chiffre1b with one 53 pixels below it.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 7
        ' First attempt: look for a placed anchor with the piece sitting 30 pixels to its right.
        ' Names are built as triangle{1..61}_{2,4,6}, so 183 names are tried, and each one is
        ' looked up by scanning every control on Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The loop keeps going after a match. If several anchors are in range, the last
                ' one found in name order decides the final position and chiffre2d.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The Top limit accepts only
                        ' anchors whose top lies more than one piece height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, and a
                            ' length of 12 simply returns the rest. For example, "triangle12_4"
                            ' gives "12_4", so couleur1 becomes "coul12_4d"; the trailing letter
                            ' selects which side's colour is asked for.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, which receives the side name
                            ' placed in couleur1.
                            couleur_triangle()
                            ' The window allows 10 pixels either way around the exact spot
                            ' (ctrl.Top, ctrl.Left + 30). Example: an anchor at Top 100, Left 200
                            ' with the piece dropped at Top 106, Left 224 gives 106 − 100 = 6 and
                            ' 224 − 230 = −6. Both are inside, so the piece snaps to Top 100, Left
                            ' 230.
                            If triangle47_1.Top - ctrl.Top <= 10 And triangle47_1.Top - ctrl.Top >= -10 And triangle47_1.Left - (ctrl.Left + 30) <= 10 And triangle47_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's "d" side any colour code from 1 to 4 is
                                ' accepted; any other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage receives the same side name, and its result is
                                    ' read from chiffred immediately afterwards.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d holds the anchor's value for row one of the
                                    ' calculation form.
                                    chiffre2d = chiffred
                                    triangle47_1.Top = ctrl.Top
                                    triangle47_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state every scan in this handler uses to recognise placed
                                    ' pieces.
                                    triangle47_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected colour sends the piece back to triangle47_2's
                                    ' spot and leaves at once, so neither the form nor the counter
                                    ' update follows.
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, look for a second placed piece exactly 30 pixels to its right on
        ' the same row. Unlike the anchor scan, this scan has no socle1 limit and no tolerance
        ' window.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's "g" side is the one facing the piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used because the piece has just been moved to
                                ' exact coordinates. Only a neighbour at exactly Left + 30 with
                                ' the same Top qualifies.
                                If triangle47_1.Left + 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                    ' Only colours 2 and 4 are accepted here; any other value
                                    ' undoes the snap.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        ' The snap disabled the piece, so it is re-enabled before
                                        ' leaving; otherwise later scans would still treat it as
                                        ' placed.
                                        triangle47_1.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This applies the same idea to a neighbour exactly 53 pixels below with the same Left.
        ' Its "h" side is checked, and only colours 1 and 4 pass.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 pixels is the vertical offset this handler uses everywhere
                                ' between a piece and the one below it; the third attempt uses it
                                ' too.
                                If triangle47_1.Top + 53 = ctrl3.Top And triangle47_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        triangle47_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: if a placed piece from the _1/_3/_5 set sits at exactly the piece's
        ' position, the drop is undone. It runs even when trg1 is 0, and always before the form is
        ' opened. The name test excludes triangle47_1, which belongs to this set and, once
        ' disabled by a snap, would otherwise match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then
                                triangle47_1.Enabled = True
                                triangle47_1.Top = triangle47_2.Top
                                triangle47_1.Left = triangle47_2.Left
                                triangle47_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is built only after all the checks above have passed. Each filled row pairs one
        ' neighbour value with the matching value of this piece.
        If trg1 = 1 Then
            ' A new calculseul instance is created on every successful drop. Show is non-modal, so
            ' this handler goes on filling the form's fields after it appears.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves row one's operand and sign texts untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: a neighbour value of 1
                ' against chiffre1g = 2 fails 1 > 2, so chiffre1 shows 2 and chiffre2 shows 1;
                ' with equal values chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. A result of 1 keeps the neighbour value first, and 2 swaps the operands.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two is filled only when the right-hand neighbour passed its colour check.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Row three pairs the neighbour below with chiffre1b.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A missing neighbour blanks its row with "/" and disables that row's result box, so
            ' it cannot receive input.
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
            ' When only row one is filled, the total is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" on
            ' both of its m labels. The m labels of blanked rows are left as they were.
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
        ' Second attempt, reached only when no anchor took the piece on its right. Here the piece
        ' may sit 30 pixels to an anchor's left, matched on the anchor's "g" side with colours 2
        ' or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window is used, now centred on (ctrl.Top,
                                ' ctrl.Left − 30). Example: with an anchor at Left 200, a piece
                                ' dropped at Left 175 gives 175 − 170 = 5, which is inside, so
                                ' Left snaps to 170.
                                If triangle47_1.Top - ctrl.Top <= 10 And triangle47_1.Top - ctrl.Top >= -10 And triangle47_1.Left - (ctrl.Left - 30) <= 10 And triangle47_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_1.Top = ctrl.Top
                                        triangle47_1.Left = ctrl.Left - 30
                                        triangle47_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not reset at
                                        ' entry to this handler.
                                        gauche = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The extra side neighbour is now searched exactly 30 pixels to the left, away from
            ' the anchor. Its "d" colour is checked, and any code from 1 to 4 is accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_1.Left - 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour below follows the same rule as in the first attempt and writes the
            ' same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle47_1.Top + 53 = ctrl3.Top And triangle47_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard as after the first attempt, and it runs whether or
            ' not trg2 is set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then
                                    triangle47_1.Enabled = True
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    triangle47_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2g with chiffre1d because the anchor is on the piece's right.
            ' Row two pairs the left neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same two-way random draw as in the first attempt decides the operand
                    ' order for multiplication.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Blanking works as in the first attempt, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side anchor matched. It looks for an anchor
        ' directly below the piece, 53 pixels lower with the same Left, matched on its "h" side
        ' with colours 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test on Top − ctrl.Top + 53 measures the distance from
                                ' ctrl.Top − 53. Example: an anchor at Top 300, Left 200 with the
                                ' piece dropped at Top 250, Left 205 gives 250 − 300 + 53 = 3 and
                                ' 205 − 200 = 5. Both are inside, so the piece snaps to Top 247,
                                ' Left 200.
                                If triangle47_1.Top - ctrl.Top + 53 <= 10 And triangle47_1.Top - ctrl.Top + 53 >= -10 And triangle47_1.Left - ctrl.Left <= 10 And triangle47_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle47_1.Top = ctrl.Top - 53
                                        triangle47_1.Left = ctrl.Left
                                        triangle47_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_1.Top = triangle47_2.Top
                                        triangle47_1.Left = triangle47_2.Left

                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours for a piece snapped above an anchor: first, one exactly 30 pixels to
            ' the left ("d" side, colours 1 to 4) sets chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_1.Left - 30 = ctrl2.Left And triangle47_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then one exactly 30 pixels to the right ("g" side, colours 2 or 4) sets chiffre3g.
            ' Both side checks raise the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle47_1.Left + 30 = ctrl3.Left And triangle47_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle47_1.Top = triangle47_2.Top
                                            triangle47_1.Left = triangle47_2.Left
                                            triangle47_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs again before the form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_1.Top = ctrl4.Top And triangle47_1.Left = ctrl4.Left And ctrl4.Name <> "triangle47_1" Then
                                    triangle47_1.Enabled = True
                                    triangle47_1.Top = triangle47_2.Top
                                    triangle47_1.Left = triangle47_2.Left
                                    triangle47_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor below (chiffre2h) with chiffre1b. Whenever trd3 is 1, row
            ' two is built from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Blanking works as before, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The counter goes up once per successful snap, whichever attempt made it. It is a class
        ' field, so it accumulates across drops and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was in range, so the piece is still where it was dropped and is moved back
        ' onto triangle47_2. No snap happened, so this path never disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle47_1.Top = triangle47_2.Top
            triangle47_1.Left = triangle47_2.Left
        End If

    End Sub
End Class
