' Handles the release of the draggable triangle piece triangle4_6 on Panel1: it tries to snap the
' piece beside or beneath a disabled odd-numbered triangle, checks that each touching edge has an
' accepted colour code, and opens a calculseul form with one arithmetic row per touching edge.
' Three placements are tried in a fixed order (to the right of a neighbour, to its left, then
' under it), and each later one runs only while the trg1, trg2 and trg3 flags show that no earlier
' one snapped. Before each colour test the code puts an edge name in couleur1, calls
' couleur_triangle and reads couleur; before each digit read it puts the same name in chiffre,
' calls chiffrage and reads chiffreg, chiffred or chiffreb, so these shared fields join the steps.
' A rejected edge, or an exact overlap with a disabled even-numbered triangle, sends the piece
' back to triangle4_1's position and ends the handler. A snap that passes every check raises the
' compteurtriangle count.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle4_6. Any Exit Sub below leaves the counter
    ''' untouched and opens no calculseul form, though a form already shown stays open.
    ''' </summary>
    Private Sub triangle4_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_6.MouseUpEvent
        ' The right button hides this control and brings triangle4_1 forward in its place. The drop
        ' checks below do not run.
        If e.button = 2 Then
            ' Hiding this piece and showing triangle4_1 swaps one piece for the other in place, so
            ' only one of the two is visible after a right click.
            triangle4_6.Visible = False
            triangle4_1.Visible = True
            triangle4_1.BringToFront()
            Exit Sub
        End If

        ' The left button only ends the drag. The snap logic runs for any button but the right one.
        If e.button = 1 Then
            ' _mouseDown is cleared before any snap test, so even a rejected drop ends the drag.
            _mouseDown = False
        End If

        ' The nine flags are fields, not locals, so they must be reset on every drop. Otherwise a
        ' snap from an earlier drop would still enable the later steps and write stale rows into a
        ' new form. The digit 1 stands for the first placement mode (right of a neighbour), 2 for
        ' the left mode and 3 for the under mode. The letter g marks the main snap, d the
        ' neighbour on the opposite side and h the third edge.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge digits. chiffre1g pairs with a neighbour's d edge,
        ' chiffre1d with a neighbour's g edge and chiffre1h with a neighbour's b edge. For
        ' example, after a right-of-neighbour snap the first row pairs the neighbour's d digit
        ' with 1.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1h = 6

        ' Three form variables are declared, one per placement mode, but at most one is created on
        ' a drop because the modes are tried in turn and each gate needs the earlier trg flags to
        ' be 0.
        Dim calculseul1 As calculseul

        Dim calculseul2 As calculseul

        Dim calculseul3 As calculseul

        ' The scan covers names triangle1_1 through triangle61_5 with odd suffixes 1, 3 and 5
        ' only. Each name is looked up in Panel1.Controls by a full pass, so a name with no
        ' control is skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps the rest.
                ' For "triangle12_3" that is "12_3", so the edge name becomes "coul12_3d".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles can be targets, and only while the piece's Top
                        ' is above socle1.Top minus one triangle1_1 height. For example, with
                        ' socle1.Top 500 and a height of 50, a drop at Top 450 or lower does not
                        ' snap in this mode.
                        If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                            ' The d edge of the target is read, because a right-of-neighbour snap
                            ' puts this piece against that edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel window around the spot 30 pixels right of the
                            ' target. With the target at Left 100, Top 200, a drop at Left 137,
                            ' Top 195 gives offsets 7 and -5, so it snaps. Left 141 gives 11 and
                            ' is missed.
                            If triangle4_6.Top - ctrl.Top <= 10 And triangle4_6.Top - ctrl.Top >= -10 And triangle4_6.Left - (ctrl.Left + 30) <= 10 And triangle4_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 3 and 4 are the ones accepted on a target's d edge.
                                ' Code 4 is accepted on every edge in this handler.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates, so the later side and top
                                    ' checks can test with = instead of a tolerance window.
                                    triangle4_6.Top = ctrl.Top
                                    triangle4_6.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it a valid target for later scans
                                    ' in this program, including the neighbour scans of other
                                    ' pieces.
                                    triangle4_6.Enabled = False

                                    ' The scan loops keep running after a snap. A later candidate
                                    ' is then tested against the new, snapped position.
                                    trg1 = 1
                                Else
                                    ' A wrong colour inside the snap window sends the piece back
                                    ' to triangle4_1's spot. Exit Sub skips the other two
                                    ' placement modes.
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Looks for a second disabled odd triangle exactly 30 pixels to the right at the same Top,
        ' whose g edge would then also touch this piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here because the piece was snapped to a
                                ' whole-pixel spot in the first loop.
                                If triangle4_6.Left + 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 are accepted on a g edge. chiffre3g later
                                    ' pairs with this piece's chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Here the piece is already disabled from the snap, so it
                                        ' is enabled again. Otherwise it would stay fixed at
                                        ' triangle4_1's position.
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        triangle4_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a disabled odd triangle exactly 53 pixels above at the same Left, whose b edge
        ' then touches this piece's h side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle4_6.Top - 53 = ctrl3.Top And triangle4_6.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 are accepted on a b edge. The digit goes to
                                    ' chiffre4b and later pairs with chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        triangle4_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check runs whether or not the first mode snapped. Even-numbered suffixes
        ' (2, 4 and 6) are tested, and triangle4_6 is excluded by name so that it never matches
        ' itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Only an exact match of both Top and Left counts as an overlap. On a
                            ' match the piece is enabled and returned, and Exit Sub also stops the
                            ' second and third modes from being tried.
                            If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                triangle4_6.Enabled = True
                                triangle4_6.Top = triangle4_1.Top
                                triangle4_6.Left = triangle4_1.Left
                                triangle4_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul form is built per successful right-of-neighbour snap. Row 1 is always
        ' filled, and rows 2 and 3 only when trd1 or trh1 was set.
        If trg1 = 1 Then
            calculseul1 = New calculseul
            calculseul1.Show()
            ' operation picks the sign. For 1 the neighbour digit is put first, and for 2 and 4
            ' the larger value of the pair is put first. For 3 the order is random. Any other
            ' value leaves row 1's text unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With chiffre2d at 3 and chiffre1g at 1, this branch writes 3 then 1, so the
                ' subtraction shown is "3 - 1". If the values are equal, the Else branch is taken
                ' and the order does not matter.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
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

            ' Row 2 pairs the right-hand neighbour's g digit with this piece's d digit, using the
            ' same sign and ordering rules as row 1.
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
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    ' For division the larger value is again put first. If the values are equal,
                    ' the Else branch writes chiffre1d first.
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

            ' Row 3 pairs the upper neighbour's b digit with this piece's h digit.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A row with no touching neighbour is filled with "/" and its result box is disabled,
            ' so only real edges can be answered.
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
            ' When only row 1 exists, the total box is also disabled and shows "/".
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's labels are prefixed with nombrechiffre
            ' and " x". The labels for rows that are missing stay untouched.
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

        ' Second mode: this piece sits 30 pixels to the left of a disabled odd triangle. It runs
        ' only if the first mode did not snap.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The target's g edge is read here, since this piece now touches
                                ' the target's left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This is the same ±10 window as the first mode, but centred on
                                ' ctrl.Left - 30. With the target at Left 100, a drop at Left 65
                                ' gives an offset of -5 and snaps to 70.
                                If triangle4_6.Top - ctrl.Top <= 10 And triangle4_6.Top - ctrl.Top >= -10 And triangle4_6.Left - (ctrl.Left - 30) <= 10 And triangle4_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g digit goes to chiffre2g. In row 1 it
                                        ' pairs with chiffre1d, this piece's right-side digit.
                                        chiffre2g = chiffreg
                                        triangle4_6.Top = ctrl.Top
                                        triangle4_6.Left = ctrl.Left - 30
                                        triangle4_6.Enabled = False
                                        trg2 = 1

                                        ' gauche is set only in this mode, and nothing in this
                                        ' handler reads it or resets it.
                                        gauche = 1
                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        ' This branch does not re-enable the piece, unlike the
                                        ' neighbour checks that follow a snap.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' After a left snap, the other side to test is 30 pixels to the left, where a disabled
            ' triangle's d edge would touch this piece's g side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_6.Left - 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                        ' Codes 3 and 4 are accepted on a d edge. The digit is
                                        ' stored in chiffre3d, which the third mode also writes.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This checks for the same upper neighbour as the first mode: a disabled odd triangle
            ' exactly 53 pixels above with the same Left, read on its b edge.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle4_6.Top - 53 = ctrl3.Top And triangle4_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated after the second mode snaps. Because the check in the
            ' first block has already run, this pass tests the snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                    triangle4_6.Enabled = True
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    triangle4_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second-mode form mirrors the first. Row 1 is (chiffre2g, chiffre1d), row 2 is
            ' (chiffre3d, chiffre1g) and row 3 is (chiffre4b, chiffre1h).
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g at 5 and chiffre1d at 8, the Else branch writes 8 then 5, so
                    ' the subtraction is "8 - 5".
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 exists only when a left-hand neighbour matched. It pairs that neighbour's
                ' d digit with this piece's digit 1 on the g side.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 is built from the upper neighbour in the same way as in the first mode.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The filler rules are the same as for the first form: a row with no neighbour
                ' gets "/" and a disabled result box.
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

                ' The multiplier labels follow the same rule as in the first form.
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

        ' Third mode: the piece goes directly under a disabled odd triangle. It is tried only when
        ' both side modes failed to snap.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is ±10 pixels around ctrl.Top + 53 and ctrl.Left.
                                ' With the target at Top 200, Left 100, a drop at Top 258, Left 96
                                ' gives offsets 5 and -4, so the piece snaps to Top 253, Left 100.
                                If triangle4_6.Top - ctrl.Top - 53 <= 10 And triangle4_6.Top - ctrl.Top - 53 >= -10 And triangle4_6.Left - ctrl.Left <= 10 And triangle4_6.Left - ctrl.Left >= -10 Then
                                    ' The target's b edge must have code 2 or 4. Its digit is
                                    ' stored in chiffre2b and pairs with chiffre1h in row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top is set to ctrl.Top + 53 so that the checks below can
                                        ' use exact equality. This is the same 53-pixel row step
                                        ' that the upper-neighbour checks in the side modes use.
                                        triangle4_6.Top = ctrl.Top + 53
                                        triangle4_6.Left = ctrl.Left
                                        triangle4_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_6.Top = triangle4_1.Top
                                        triangle4_6.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this mode the side neighbours are tested. A triangle 30 pixels to the left
            ' contributes its d edge, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_6.Left - 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A triangle 30 pixels to the right contributes its g edge to chiffre4g, which pairs
            ' with chiffre1d. Note that the trh3 flag here marks this right-side row, not an upper
            ' edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_6.Left + 30 = ctrl3.Left And triangle4_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_6.Top = triangle4_1.Top
                                            triangle4_6.Left = triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check is also repeated for the under position. Exit Sub here also skips
            ' the counter update.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                    triangle4_6.Enabled = True
                                    triangle4_6.Top = triangle4_1.Top
                                    triangle4_6.Left = triangle4_1.Left
                                    triangle4_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The under-mode form uses row 1 (chiffre2b, chiffre1h), row 2 (chiffre3d, chiffre1g)
            ' and row 3 (chiffre4g, chiffre1d).
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                ' With chiffre2b at 2 and chiffre1h at 6, addition writes "2 + 6". Subtraction and
                ' division write 6 first, because chiffre2b > chiffre1h is false.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 uses the left-hand neighbour found in this mode. Its sign and order follow
                ' the same rules as the other forms.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 uses the right-hand neighbour's g digit. The largest-first ordering for
                ' "-" and ":" is the same as elsewhere.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' A side with no matching neighbour shows "/" and has its result box disabled. If
                ' both sides are empty, the total box is also disabled below.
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

                ' The multiplier labels are added only for rows that were actually filled in this
                ' mode.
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

        ' Reached only when no mode snapped and no Exit Sub ran: the piece goes back to
        ' triangle4_1's spot. Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_6.Top = triangle4_1.Top
            triangle4_6.Left = triangle4_1.Left
        End If

        ' Because the three modes are exclusive, the counter goes up by exactly one per accepted
        ' drop, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
