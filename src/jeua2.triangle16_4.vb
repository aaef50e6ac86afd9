' Handles the mouse release of triangle16_4 on jeua2. A right click swaps it for triangle16_5;
' otherwise the code tries to snap it against an already placed triangle in Panel1 and then opens
' a calculseul form with one to three calculations. Placement is tried in up to three orders
' (anchor on the left, anchor on the right, anchor above), and each later order runs only when the
' earlier ones found no anchor. Each candidate edge goes through couleur_triangle and chiffrage by
' way of the shared fields couleur1 and chiffre. The trg/trd/trh flags carry the matched edges
' into the form-filling phase, and a rejected placement sends the piece back to triangle16_1's
' position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is a new position and Enabled state for triangle16_4, plus an optional calculseul
    ''' form. Every exit path either leaves the piece snapped and disabled or returns it to
    ''' triangle16_1's Top/Left. Only a path that reaches the end with an anchor found increments
    ''' the counter.
    ''' </summary>
    Private Sub triangle16_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_4.MouseUpEvent
        ' The right button only swaps in triangle16_5 and leaves the handler. The snapping below
        ' does not run.
        If e.button = 2 Then
            triangle16_4.Visible = False
            triangle16_5.Visible = True
            triangle16_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than 2 still falls through to
        ' the snapping logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are cleared on every release so results from an earlier drop cannot leak in.
        ' trgN means attempt N found its anchor, and trdN/trhN mean that attempt's second and
        ' third neighbours matched. The chiffreNx value fields are not cleared, so later code uses
        ' a value only when its flag is 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own numbers, used as the second operand of each row. chiffre1g
        ' faces a triangle on its left, chiffre1d one on its right, and chiffre1h one at Top - 53.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 5


        'aimanter à l'intérieur
        For a = 1 To 61
            ' Only suffixes 1, 3 and 5 are tried as anchors here, across rows 1 to 61. Names that
            ' do not exist in Panel1 simply never match.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are found by scanning Panel1.Controls for a name match. The scan does
                ' not stop at the first hit, so a later match is measured from the position the
                ' piece was already snapped to.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled triangle counts as placed. The Top guard only allows snapping
                        ' while the piece sits more than one triangle1_1 height above socle1. For
                        ' example, with socle1.Top 600 and a height of 50, Top must be below 550.
                        If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Because "triangle" is 8 characters, Mid from position 9 keeps only
                            ' the suffix. For example, "triangle12_3" gives "coul12_3d". couleur
                            ' is read back after the couleur_triangle call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Both axes use an inclusive ±10 pixel window around the spot 30
                            ' pixels right of the anchor. For example, an anchor at Top 200/Left
                            ' 100 and the piece at Top 207/Left 133 gives differences of 7 and 3,
                            ' so the piece snaps to 200/130.
                            If triangle16_4.Top - ctrl.Top <= 10 And triangle16_4.Top - ctrl.Top >= -10 And triangle16_4.Left - (ctrl.Left + 30) <= 10 And triangle16_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right-hand edge is accepted only when couleur is 3
                                ' or 4. Any other value rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same coul name, and its result for
                                    ' this edge is read from chiffred into chiffre2d.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap uses exact coordinates so the neighbour checks
                                    ' below can compare with "=". Disabling the piece marks it as
                                    ' placed for later searches, including the overlap scan, which
                                    ' is why that scan excludes the piece's own name.
                                    triangle16_4.Top = ctrl.Top
                                    triangle16_4.Left = ctrl.Left + 30
                                    triangle16_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong edge value sends the piece back to triangle16_1's
                                    ' position and exits. No form is shown and the counter is not
                                    ' incremented.
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The neighbour checks use exact equality instead of a window because the piece is already
        ' aligned to the grid. This one looks for a placed triangle exactly 30 pixels to the
        ' right.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with the piece at Left 130 and Top 200, only a
                                ' disabled triangle at Left 160 and Top 200 matches.
                                If triangle16_4.Left + 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then
                                    'si un chiffre est inscrit 
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is restored here because the anchor step
                                        ' disabled the piece. Without it, the returned piece would
                                        ' stay marked as placed.
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        triangle16_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third check looks for a placed triangle exactly 53 pixels above the piece at the
        ' same Left. Its "b" edge is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle16_4.Top - 53 = ctrl3.Top And triangle16_4.Left = ctrl3.Left Then
                                    'si un chiffre est inscrit 
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        triangle16_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'aimanter à l'extérieur
        For h = 1 To 61
            ' This overlap scan covers suffixes 2, 4 and 6 and runs whether or not trg1 was set.
            ' It rejects a piece sitting exactly on another placed triangle.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle16_4 has an even suffix, and after snapping it is disabled,
                            ' so without the name exclusion it would match itself and always be
                            ' sent back.
                            If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_4" Then
                                ' Enabled is set before and after the move. In either case the
                                ' piece ends up enabled at triangle16_1's position before the
                                ' handler exits.
                                triangle16_4.Enabled = True
                                triangle16_4.Top = triangle16_1.Top
                                triangle16_4.Left = triangle16_1.Left
                                triangle16_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The form is created and shown only after every check above has passed. Rows are then
        ' filled from the values gathered for attempt 1.
        If trg1 = 1 Then
            Dim f As New calculseul()
            f.Show()
            ' Operation codes 1 to 4 select the sign shown: +, -, x and :. Row 1 pairs the left
            ' anchor's value chiffre2d with the piece's chiffre1g (8).
            If operation = 1 Then
                f.chiffre1.Text = chiffre2d
                f.chiffre2.Text = chiffre1g
                f.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. For example, with chiffre2d = 3 the
                ' row reads 8 - 3, and with chiffre2d = 9 it reads 9 - 8.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() lies in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. That picks the operand
                ' order of the multiplication at random. Randomize reseeds before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with the piece's chiffre1d (2), using
            ' the same per-operation ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    f.chiffre3.Text = chiffre3g
                    f.chiffre4.Text = chiffre1d
                    f.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with the piece's chiffre1h (5).
            If trh1 = 1 Then
                If operation = 1 Then
                    f.chiffre5.Text = chiffre4b
                    f.chiffre6.Text = chiffre1h
                    f.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        f.chiffre5.Text = chiffre4b
                        f.chiffre6.Text = chiffre1h
                    Else
                        f.chiffre5.Text = chiffre1h
                        f.chiffre6.Text = chiffre4b
                    End If
                    f.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre5.Text = chiffre4b
                        f.chiffre6.Text = chiffre1h
                    Else
                        f.chiffre5.Text = chiffre1h
                        f.chiffre6.Text = chiffre4b
                    End If
                    f.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        f.chiffre5.Text = chiffre4b
                        f.chiffre6.Text = chiffre1h
                    Else
                        f.chiffre5.Text = chiffre1h
                        f.chiffre6.Text = chiffre4b
                    End If
                    f.signe3.Text = ":"
                End If
            End If


            ' A row without a matched neighbour shows "/" in both operands and in its result. The
            ' result field is disabled so it cannot be answered.
            If trd1 = 0 Then
                f.chiffre3.Text = "/"
                f.chiffre4.Text = "/"
                f.resultat2.Text = "/"
                f.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f.chiffre5.Text = "/"
                f.chiffre6.Text = "/"
                f.resultat3.Text = "/"
                f.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total field is also filled with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                f.total.Text = "/"
                f.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each operand label of a filled row gets a multiplier
            ' prefix from nombrechiffre. Rows left at "/" get no prefix.
            If chiffremultiple = 1 Then
                f.m1.Text = nombrechiffre & " x"
                f.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f.m3.Text = nombrechiffre & " x"
                    f.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f.m5.Text = nombrechiffre & " x"
                    f.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second attempt runs only when no left anchor was found. Here the piece is placed 30
        ' pixels to the left of an anchor instead.
        If trg1 = 0 Then
            'aimanter à l'intérieur
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The search and guard are the same as in the first attempt, but the
                            ' anchor's "g" edge is read.
                            If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is now 30 pixels left of the anchor. For example, an
                                ' anchor at Left 160 and Top 200 with the piece at Left 125 and
                                ' Top 195 gives differences of -5 and -5, so the piece snaps to
                                ' 130/200.
                                If triangle16_4.Top - ctrl.Top <= 10 And triangle16_4.Top - ctrl.Top >= -10 And triangle16_4.Left - (ctrl.Left - 30) <= 10 And triangle16_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's left-hand edge must have couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_4.Top = ctrl.Top
                                        triangle16_4.Left = ctrl.Left - 30
                                        triangle16_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt, and nothing in this
                                        ' handler reads it back.
                                        gauche = 1
                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour sits exactly 30 pixels to the left of the piece. Its "d" edge
            ' must have couleur 3 or 4 and is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_4.Left - 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then
                                        'si un chiffre est inscrit 
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_4.Top = triangle16_1.Top
                                            triangle16_4.Left = triangle16_1.Left
                                            triangle16_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper neighbour check is identical to attempt 1 and writes the same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle16_4.Top - 53 = ctrl3.Top And triangle16_4.Left = ctrl3.Left Then
                                        'si un chiffre est inscrit 
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle16_4.Top = triangle16_1.Top
                                            triangle16_4.Left = triangle16_1.Left
                                            triangle16_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'aimanter à l'extérieur
            For h = 1 To 61
                ' Unlike in attempt 1, this overlap scan runs only inside the trg1 = 0 branch.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_4" Then
                                    triangle16_4.Enabled = True
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    triangle16_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' For attempt 2, row 1 pairs the right anchor's chiffre2g with chiffre1d (2).
        If trg2 = 1 Then
            Dim f As New calculseul()
            f.Show()
            If operation = 1 Then
                f.chiffre1.Text = chiffre2g
                f.chiffre2.Text = chiffre1d
                f.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2g > chiffre1d Then
                    f.chiffre1.Text = chiffre2g
                    f.chiffre2.Text = chiffre1d
                Else
                    f.chiffre1.Text = chiffre1d
                    f.chiffre2.Text = chiffre2g
                End If
                f.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    f.chiffre1.Text = chiffre2g
                    f.chiffre2.Text = chiffre1d
                Else
                    f.chiffre1.Text = chiffre1d
                    f.chiffre2.Text = chiffre2g
                End If
                f.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2g > chiffre1d Then
                    f.chiffre1.Text = chiffre2g
                    f.chiffre2.Text = chiffre1d
                Else
                    f.chiffre1.Text = chiffre1d
                    f.chiffre2.Text = chiffre2g
                End If
                f.signe1.Text = ":"
            End If

            ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g (8).
            If trd2 = 1 Then
                If operation = 1 Then
                    f.chiffre3.Text = chiffre3d
                    f.chiffre4.Text = chiffre1g
                    f.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                    Else
                        f.chiffre3.Text = chiffre1g
                        f.chiffre4.Text = chiffre3d
                    End If
                    f.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                    Else
                        f.chiffre3.Text = chiffre1g
                        f.chiffre4.Text = chiffre3d
                    End If
                    f.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                    Else
                        f.chiffre3.Text = chiffre1g
                        f.chiffre4.Text = chiffre3d
                    End If
                    f.signe2.Text = ":"
                End If
            End If

            ' Row 3 is the same as in attempt 1: chiffre4b against chiffre1h.
            If trh2 = 1 Then
                If operation = 1 Then
                    f.chiffre5.Text = chiffre4b
                    f.chiffre6.Text = chiffre1h
                    f.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        f.chiffre5.Text = chiffre4b
                        f.chiffre6.Text = chiffre1h
                    Else
                        f.chiffre5.Text = chiffre1h
                        f.chiffre6.Text = chiffre4b
                    End If
                    f.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre5.Text = chiffre4b
                        f.chiffre6.Text = chiffre1h
                    Else
                        f.chiffre5.Text = chiffre1h
                        f.chiffre6.Text = chiffre4b
                    End If
                    f.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        f.chiffre5.Text = chiffre4b
                        f.chiffre6.Text = chiffre1h
                    Else
                        f.chiffre5.Text = chiffre1h
                        f.chiffre6.Text = chiffre4b
                    End If
                    f.signe3.Text = ":"
                End If
            End If

            ' The placeholder and disabling rules mirror attempt 1, keyed on the trd2/trh2 flags.
            If trd2 = 0 Then
                f.chiffre3.Text = "/"
                f.chiffre4.Text = "/"
                f.resultat2.Text = "/"
                f.resultat2.Enabled = False
            End If
            If trh2 = 0 Then
                f.chiffre5.Text = "/"
                f.chiffre6.Text = "/"
                f.resultat3.Text = "/"
                f.resultat3.Enabled = False
            End If
            If trd2 = 0 And trh2 = 0 Then
                f.total.Text = "/"
                f.total.Enabled = False
            End If

            ' The multiplier labels are applied just as in attempt 1.
            If chiffremultiple = 1 Then
                f.m1.Text = nombrechiffre & " x"
                f.m2.Text = nombrechiffre & " x"
                If trd2 = 1 Then
                    f.m3.Text = nombrechiffre & " x"
                    f.m4.Text = nombrechiffre & " x"
                End If
                If trh2 = 1 Then
                    f.m5.Text = nombrechiffre & " x"
                    f.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' The third attempt runs only when neither side anchor was found. Here the piece is placed
        ' 53 pixels below an anchor at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            'aimanter à l'intérieur
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle16_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the anchor. For example,
                                ' an anchor at Top 200 with the piece at Top 250 gives 250 - 200 -
                                ' 53 = -3, so it snaps to Top 253.
                                If triangle16_4.Top - ctrl.Top - 53 <= 10 And triangle16_4.Top - ctrl.Top - 53 >= -10 And triangle16_4.Left - ctrl.Left <= 10 And triangle16_4.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "b" edge must have couleur 1 or 4, and its
                                    ' value goes into chiffre2b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle16_4.Top = ctrl.Top + 53
                                        triangle16_4.Left = ctrl.Left
                                        triangle16_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour at exactly Left - 30 gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_4.Left - 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then
                                        'si un chiffre est inscrit 
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_4.Top = triangle16_1.Top
                                            triangle16_4.Left = triangle16_1.Left
                                            triangle16_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour at exactly Left + 30 gives chiffre4g. In this attempt it fills
            ' row 3, so it sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle16_4.Left + 30 = ctrl3.Left And triangle16_4.Top = ctrl3.Top Then
                                        'si un chiffre est inscrit 
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle16_4.Top = triangle16_1.Top
                                            triangle16_4.Left = triangle16_1.Left
                                            triangle16_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'aimanter à l'extérieur
            For h = 1 To 61
                ' This overlap scan is the same as in attempt 2 and runs only when both side
                ' attempts failed.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle16_4" Then
                                    triangle16_4.Enabled = True
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    triangle16_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' For attempt 3, row 1 pairs the upper anchor's chiffre2b with chiffre1h (5).
        If trg3 = 1 Then
            Dim f As New calculseul()
            f.Show()
            If operation = 1 Then
                f.chiffre1.Text = chiffre2b
                f.chiffre2.Text = chiffre1h
                f.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2b > chiffre1h Then
                    f.chiffre1.Text = chiffre2b
                    f.chiffre2.Text = chiffre1h
                Else
                    f.chiffre1.Text = chiffre1h
                    f.chiffre2.Text = chiffre2b
                End If
                f.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    f.chiffre1.Text = chiffre2b
                    f.chiffre2.Text = chiffre1h
                Else
                    f.chiffre1.Text = chiffre1h
                    f.chiffre2.Text = chiffre2b
                End If
                f.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2b > chiffre1h Then
                    f.chiffre1.Text = chiffre2b
                    f.chiffre2.Text = chiffre1h
                Else
                    f.chiffre1.Text = chiffre1h
                    f.chiffre2.Text = chiffre2b
                End If
                f.signe1.Text = ":"
            End If

            ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g (8).
            If trd3 = 1 Then
                If operation = 1 Then
                    f.chiffre3.Text = chiffre3d
                    f.chiffre4.Text = chiffre1g
                    f.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                    Else
                        f.chiffre3.Text = chiffre1g
                        f.chiffre4.Text = chiffre3d
                    End If
                    f.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                    Else
                        f.chiffre3.Text = chiffre1g
                        f.chiffre4.Text = chiffre3d
                    End If
                    f.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                    Else
                        f.chiffre3.Text = chiffre1g
                        f.chiffre4.Text = chiffre3d
                    End If
                    f.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d (2).
            If trh3 = 1 Then
                If operation = 1 Then
                    f.chiffre5.Text = chiffre4g
                    f.chiffre6.Text = chiffre1d
                    f.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4g > chiffre1d Then
                        f.chiffre5.Text = chiffre4g
                        f.chiffre6.Text = chiffre1d
                    Else
                        f.chiffre5.Text = chiffre1d
                        f.chiffre6.Text = chiffre4g
                    End If
                    f.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        f.chiffre5.Text = chiffre4g
                        f.chiffre6.Text = chiffre1d
                    Else
                        f.chiffre5.Text = chiffre1d
                        f.chiffre6.Text = chiffre4g
                    End If
                    f.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4g > chiffre1d Then
                        f.chiffre5.Text = chiffre4g
                        f.chiffre6.Text = chiffre1d
                    Else
                        f.chiffre5.Text = chiffre1d
                        f.chiffre6.Text = chiffre4g
                    End If
                    f.signe3.Text = ":"
                End If
            End If

            ' The placeholders are keyed on trd3/trh3 with the same rules as the other attempts.
            If trd3 = 0 Then
                f.chiffre3.Text = "/"
                f.chiffre4.Text = "/"
                f.resultat2.Text = "/"
                f.resultat2.Enabled = False
            End If
            If trh3 = 0 Then
                f.chiffre5.Text = "/"
                f.chiffre6.Text = "/"
                f.resultat3.Text = "/"
                f.resultat3.Enabled = False
            End If
            If trd3 = 0 And trh3 = 0 Then
                f.total.Text = "/"
                f.total.Enabled = False
            End If

            ' The multiplier labels follow the same rule as in the other attempts.
            If chiffremultiple = 1 Then
                f.m1.Text = nombrechiffre & " x"
                f.m2.Text = nombrechiffre & " x"
                If trd3 = 1 Then
                    f.m3.Text = nombrechiffre & " x"
                    f.m4.Text = nombrechiffre & " x"
                End If
                If trh3 = 1 Then
                    f.m5.Text = nombrechiffre & " x"
                    f.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' When no attempt found an anchor, the piece returns to triangle16_1's position. Its
        ' Enabled state is untouched because no anchor step disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_4.Top = triangle16_1.Top
            triangle16_4.Left = triangle16_1.Left
        End If
        ' The count rises by one per accepted placement and is shown in compteur. Paths that
        ' exited early never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
