' Handles the mouse release of the piece triangle19_3 on the jeua2 form. It tries to snap the
' piece beside a piece already fixed in Panel1, checks the colour values of the new neighbours,
' and opens a calculseul window with one arithmetic row for each matched edge. Three placements
' are tried in turn: to the right of a fixed piece, to its left, then above it, and each later one
' runs only when the earlier ones found nothing. The code sets couleur1 or chiffre before every
' call to couleur_triangle or chiffrage and reads couleur or chiffred, chiffreg or chiffreh right
' after it, so each call must follow its input string. A failed check sends the piece back to
' where triangle19_2 sits and leaves the handler early.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle19_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_3.MouseUpEvent
        ' A right release does not go on to the placement checks below. After a right click this
        ' piece is hidden, and its position is not tested.
        If e.button = 2 Then
            ' Button value 2 is handled here. triangle19_4 is shown in this piece's place and
            ' brought to the front of the panel's z-order, so it draws over any control that
            ' overlaps it.
            triangle19_3.Visible = False
            triangle19_4.Visible = True
            triangle19_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release (value 1) clears _mouseDown. Any button value other than 1 or 2
        ' leaves the flag as it is but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are shared fields, not locals, so they are zeroed on every release;
        ' otherwise a match from an earlier drop would still count. Index 1 marks the right-of
        ' attempt, 2 the left-of attempt and 3 the above attempt. The trg flag marks the snap
        ' itself, and trd and trh mark the second and third rows of the sum window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers carried by this piece. chiffre1g pairs with a piece to its
        ' left, chiffre1d with a piece to its right and chiffre1b with a piece under it. For
        ' example, under operation 1 a snap to the right of a piece whose chiffred is 5 gives the
        ' row 5 + 2.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1b = 2
        ' First attempt: scan the even-numbered pieces triangle1_2 to triangle61_6 (second index
        ' 2, 4 or 6) and try to place this piece 30 pixels to the right of one of them. Each built
        ' name is matched by walking every control in Panel1, so a name with no control is simply
        ' skipped.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls()
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a piece already fixed in place, which
                        ' is the same mark this handler puts on triangle19_3 when it snaps. A
                        ' piece whose top is not at least one triangle1_1 height above socle1 is
                        ' not a snap target.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 drops the eight letters of "triangle",
                            ' so triangle19_4 gives couleur1 "coul19_4d". The length 12 only caps
                            ' how much of the tail is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts as near when both offsets from the spot 30 pixels
                            ' right of ctrl lie within 10 pixels, inclusive. Example: with ctrl at
                            ' Left 100, Top 200 and this piece released at Left 137, Top 195, the
                            ' offsets are 7 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle19_3.Top - ctrl.Top <= 10 And triangle19_3.Top - ctrl.Top >= -10 And triangle19_3.Left - (ctrl.Left + 30) <= 10 And triangle19_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' A couleur of 4 passes here as well as 1. The value 4 also passes
                                ' the checks for the other two sides further down, so it acts as a
                                ' match for any edge.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is copied into chiffre2d straight away, before any
                                    ' later chiffrage call in this handler fills the shared result
                                    ' fields again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle19_3.Top = ctrl.Top
                                    triangle19_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, and the later scans
                                    ' rely on this mark. The scan keeps going after a match, so a
                                    ' later control that also lies within reach is tested against
                                    ' the new position.
                                    triangle19_3.Enabled = False
                                    ' trg1 gates both neighbour scans and the first window. It
                                    ' also keeps the left and above attempts from running.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle19_2's
                                    ' spot and the handler ends. Unlike the neighbour scans below,
                                    ' this branch does not reset Enabled.
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second row: with the piece snapped, look for a fixed even-numbered piece exactly 30
        ' pixels to its right on the same Top. Exact equality is enough here because a snap sets
        ' the position to exact offsets.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls()
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This reads the neighbour's g-suffixed entry, and only a couleur
                                ' of 2 or 4 accepts it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle19_3.Left + 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap fully: the position goes back
                                        ' to triangle19_2 and Enabled is restored, since the snap
                                        ' step had disabled the piece. trg1 stays 1, but the early
                                        ' exit means no window opens and the counter is not
                                        ' raised.
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        triangle19_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third row: a fixed piece exactly 53 pixels lower at the same Left counts as the
        ' neighbour below. Its h entry must give a couleur of 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls()
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle19_3.Top + 53 = ctrl3.Top And triangle19_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        triangle19_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the odd-numbered pieces (second index 1, 3 or 5): if this piece now
        ' sits exactly on a fixed one, the drop is undone and nothing is shown. The name test
        ' skips triangle19_3 itself, which is odd-numbered and, once snapped, disabled, so it
        ' would otherwise always match its own position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls()
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                ' Enabled is set True both before and after the move, so the piece
                                ' ends up enabled however it got here.
                                triangle19_3.Enabled = True
                                triangle19_3.Top = triangle19_2.Top
                                triangle19_3.Left = triangle19_2.Left
                                triangle19_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This opens a fresh calculseul window for the drop. Its first row is always filled, and
        ' the other two are filled only when trd1 or trh1 was set. The labels are written after
        ' Show, so the window is already visible while they are filled.
        If trg1 = 1 Then
            Dim affiche As New calculseul
            affiche.Show()
            ' operation picks the sign: 1 for addition, 2 for subtraction, 3 for multiplication
            ' and 4 for division, each written with its own symbol. Any other value leaves the
            ' first row's labels untouched here.
            If operation = 1 Then
                affiche.chiffre1.Text = chiffre2d
                affiche.chiffre2.Text = chiffre1g
                affiche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that wins the > comparison goes first, so the row
                ' reads larger minus smaller. Example: chiffre2d 3 against chiffre1g 2 shows 3 -
                ' 2, while chiffre2d 1 shows 2 - 1.
                If chiffre2d > chiffre1g Then
                    affiche.chiffre1.Text = chiffre2d
                    affiche.chiffre2.Text = chiffre1g
                Else
                    affiche.chiffre1.Text = chiffre1g
                    affiche.chiffre2.Text = chiffre2d
                End If
                affiche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer. Rnd lies in [0, 1), so 2
                ' * Rnd() + 1 lies in [1, 3), and Int gives 1 or 2, each about half the time; the
                ' order of the factors is therefore random. For example, Rnd 0.7 gives Int(2.4) =
                ' 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    affiche.chiffre1.Text = chiffre2d
                    affiche.chiffre2.Text = chiffre1g
                Else
                    affiche.chiffre1.Text = chiffre1g
                    affiche.chiffre2.Text = chiffre2d
                End If
                affiche.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, so the larger value is the
                ' dividend.
                If chiffre2d > chiffre1g Then
                    affiche.chiffre1.Text = chiffre2d
                    affiche.chiffre2.Text = chiffre1g
                Else
                    affiche.chiffre1.Text = chiffre1g
                    affiche.chiffre2.Text = chiffre2d
                End If
                affiche.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's chiffre3g with this piece's
            ' chiffre1d. For example, under operation 1 with chiffre3g 4 it reads 4 + 9.
            If trd1 = 1 Then
                If operation = 1 Then
                    affiche.chiffre3.Text = chiffre3g
                    affiche.chiffre4.Text = chiffre1d
                    affiche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        affiche.chiffre3.Text = chiffre3g
                        affiche.chiffre4.Text = chiffre1d
                    Else
                        affiche.chiffre3.Text = chiffre1d
                        affiche.chiffre4.Text = chiffre3g
                    End If
                    affiche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affiche.chiffre3.Text = chiffre3g
                        affiche.chiffre4.Text = chiffre1d
                    Else
                        affiche.chiffre3.Text = chiffre1d
                        affiche.chiffre4.Text = chiffre3g
                    End If
                    affiche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        affiche.chiffre3.Text = chiffre3g
                        affiche.chiffre4.Text = chiffre1d
                    Else
                        affiche.chiffre3.Text = chiffre1d
                        affiche.chiffre4.Text = chiffre3g
                    End If
                    affiche.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, under the same
            ' ordering rules as the first two rows.
            If trh1 = 1 Then

                If operation = 1 Then
                    affiche.chiffre5.Text = chiffre4h
                    affiche.chiffre6.Text = chiffre1b
                    affiche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        affiche.chiffre5.Text = chiffre4h
                        affiche.chiffre6.Text = chiffre1b
                    Else
                        affiche.chiffre5.Text = chiffre1b
                        affiche.chiffre6.Text = chiffre4h
                    End If
                    affiche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affiche.chiffre5.Text = chiffre4h
                        affiche.chiffre6.Text = chiffre1b
                    Else
                        affiche.chiffre5.Text = chiffre1b
                        affiche.chiffre6.Text = chiffre4h
                    End If
                    affiche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        affiche.chiffre5.Text = chiffre4h
                        affiche.chiffre6.Text = chiffre1b
                    Else
                        affiche.chiffre5.Text = chiffre1b
                        affiche.chiffre6.Text = chiffre4h
                    End If
                    affiche.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in the answer box. The answer
            ' box is also disabled so it cannot be filled in.
            If trd1 = 0 Then
                affiche.chiffre3.Text = "/"
                affiche.chiffre4.Text = "/"
                affiche.resultat2.Text = "/"
                affiche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                affiche.chiffre5.Text = "/"
                affiche.chiffre6.Text = "/"
                affiche.resultat3.Text = "/"
                affiche.resultat3.Enabled = False
            End If
            ' When only the first row is present, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                affiche.total.Text = "/"
                affiche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operands of each used row get the prefix
            ' nombrechiffre followed by " x". Rows shown as "/" get no prefix.
            If chiffremultiple = 1 Then
                affiche.m1.Text = nombrechiffre & " x"
                affiche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    affiche.m3.Text = nombrechiffre & " x"
                    affiche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    affiche.m5.Text = nombrechiffre & " x"
                    affiche.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second attempt, taken only when no right-of snap happened: the same scan looks for a
        ' spot 30 pixels to the left of a fixed even-numbered piece, with the same 10-pixel
        ' tolerance. This time it reads the g entry and accepts a couleur of 2 or 4. gauche is set
        ' to 1 only on this path.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls()
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with ctrl at Left 100, Top 200 and a release at Left
                                ' 65, Top 208, the offsets from Left 70 are -5 and 8, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle19_3.Top - ctrl.Top <= 10 And triangle19_3.Top - ctrl.Top >= -10 And triangle19_3.Left - (ctrl.Left - 30) <= 10 And triangle19_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_3.Top = ctrl.Top
                                        triangle19_3.Left = ctrl.Left - 30
                                        triangle19_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With this piece to the left of ctrl, a further fixed piece exactly 30 pixels to its
            ' left on the same Top is its left neighbour. That piece's d entry must give 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_3.Left - 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same check as in the first attempt, for a piece exactly 53 pixels below
            ' at the same Left.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle19_3.Top + 53 = ctrl3.Top And triangle19_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as after the first attempt, run on the new position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls()
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                    triangle19_3.Enabled = True
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    triangle19_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window layout matches the first attempt, but the first row pairs the right-hand
            ' piece's chiffre2g with this piece's chiffre1d. The second row pairs the left
            ' neighbour's chiffre3d with chiffre1g. Example: under operation 2 with chiffre2g 4,
            ' the first row shows 9 - 4.
            If trg2 = 1 Then
                Dim affiche2 As New calculseul
                affiche2.Show()
                If operation = 1 Then
                    affiche2.chiffre1.Text = chiffre2g
                    affiche2.chiffre2.Text = chiffre1d
                    affiche2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        affiche2.chiffre1.Text = chiffre2g
                        affiche2.chiffre2.Text = chiffre1d
                    Else
                        affiche2.chiffre1.Text = chiffre1d
                        affiche2.chiffre2.Text = chiffre2g
                    End If
                    affiche2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affiche2.chiffre1.Text = chiffre2g
                        affiche2.chiffre2.Text = chiffre1d
                    Else
                        affiche2.chiffre1.Text = chiffre1d
                        affiche2.chiffre2.Text = chiffre2g
                    End If
                    affiche2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        affiche2.chiffre1.Text = chiffre2g
                        affiche2.chiffre2.Text = chiffre1d
                    Else
                        affiche2.chiffre1.Text = chiffre1d
                        affiche2.chiffre2.Text = chiffre2g
                    End If
                    affiche2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        affiche2.chiffre3.Text = chiffre3d
                        affiche2.chiffre4.Text = chiffre1g
                        affiche2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            affiche2.chiffre3.Text = chiffre3d
                            affiche2.chiffre4.Text = chiffre1g
                        Else
                            affiche2.chiffre3.Text = chiffre1g
                            affiche2.chiffre4.Text = chiffre3d
                        End If
                        affiche2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affiche2.chiffre3.Text = chiffre3d
                            affiche2.chiffre4.Text = chiffre1g
                        Else
                            affiche2.chiffre3.Text = chiffre1g
                            affiche2.chiffre4.Text = chiffre3d
                        End If
                        affiche2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            affiche2.chiffre3.Text = chiffre3d
                            affiche2.chiffre4.Text = chiffre1g
                        Else
                            affiche2.chiffre3.Text = chiffre1g
                            affiche2.chiffre4.Text = chiffre3d
                        End If
                        affiche2.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        affiche2.chiffre5.Text = chiffre4h
                        affiche2.chiffre6.Text = chiffre1b
                        affiche2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            affiche2.chiffre5.Text = chiffre4h
                            affiche2.chiffre6.Text = chiffre1b
                        Else
                            affiche2.chiffre5.Text = chiffre1b
                            affiche2.chiffre6.Text = chiffre4h
                        End If
                        affiche2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affiche2.chiffre5.Text = chiffre4h
                            affiche2.chiffre6.Text = chiffre1b
                        Else
                            affiche2.chiffre5.Text = chiffre1b
                            affiche2.chiffre6.Text = chiffre4h
                        End If
                        affiche2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            affiche2.chiffre5.Text = chiffre4h
                            affiche2.chiffre6.Text = chiffre1b
                        Else
                            affiche2.chiffre5.Text = chiffre1b
                            affiche2.chiffre6.Text = chiffre4h
                        End If
                        affiche2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    affiche2.chiffre3.Text = "/"
                    affiche2.chiffre4.Text = "/"
                    affiche2.resultat2.Text = "/"
                    affiche2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    affiche2.chiffre5.Text = "/"
                    affiche2.chiffre6.Text = "/"
                    affiche2.resultat3.Text = "/"
                    affiche2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    affiche2.total.Text = "/"
                    affiche2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    affiche2.m1.Text = nombrechiffre & " x"
                    affiche2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        affiche2.m3.Text = nombrechiffre & " x"
                        affiche2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        affiche2.m5.Text = nombrechiffre & " x"
                        affiche2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, run only when neither side snap happened: the target is a fixed piece
        ' below, and this piece snaps 53 pixels above it at the same Left. The target's h entry
        ' must give 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls()
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The offset is measured from ctrl.Top - 53. Example: with ctrl at
                                ' Top 300 and a release at Top 250, the offset is 250 - 300 + 53 =
                                ' 3, which is inside the 10-pixel window, so Top becomes 247.
                                If triangle19_3.Top - ctrl.Top + 53 <= 10 And triangle19_3.Top - ctrl.Top + 53 >= -10 And triangle19_3.Left - ctrl.Left <= 10 And triangle19_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle19_3.Top = ctrl.Top - 53
                                        triangle19_3.Left = ctrl.Left
                                        triangle19_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch on the lower piece's colour returns this
                                        ' piece to triangle19_2's spot before anything has been
                                        ' disabled.
                                        triangle19_3.Top = triangle19_2.Top
                                        triangle19_3.Left = triangle19_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a fixed piece exactly 30 pixels to the left on the new row and reads its d
            ' entry.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_3.Left - 30 = ctrl2.Left And triangle19_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a fixed piece exactly 30 pixels to the right and reads its g entry. A
            ' match here sets the same trd3 flag and stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle19_3.Left + 30 = ctrl3.Left And triangle19_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle19_3.Top = triangle19_2.Top
                                            triangle19_3.Left = triangle19_2.Left
                                            triangle19_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard runs again for the above placement.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls()
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_3.Top = ctrl4.Top And triangle19_3.Left = ctrl4.Left And ctrl4.Name <> "triangle19_3" Then
                                    triangle19_3.Enabled = True
                                    triangle19_3.Top = triangle19_2.Top
                                    triangle19_3.Left = triangle19_2.Left
                                    triangle19_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the lower piece's chiffre2h with chiffre1b. The second row, when
            ' trd3 is 1, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim affiche3 As New calculseul
                affiche3.Show()
                If operation = 1 Then
                    affiche3.chiffre1.Text = chiffre2h
                    affiche3.chiffre2.Text = chiffre1b
                    affiche3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        affiche3.chiffre1.Text = chiffre2h
                        affiche3.chiffre2.Text = chiffre1b
                    Else
                        affiche3.chiffre1.Text = chiffre1b
                        affiche3.chiffre2.Text = chiffre2h
                    End If
                    affiche3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        affiche3.chiffre1.Text = chiffre2h
                        affiche3.chiffre2.Text = chiffre1b
                    Else
                        affiche3.chiffre1.Text = chiffre1b
                        affiche3.chiffre2.Text = chiffre2h
                    End If
                    affiche3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        affiche3.chiffre1.Text = chiffre2h
                        affiche3.chiffre2.Text = chiffre1b
                    Else
                        affiche3.chiffre1.Text = chiffre1b
                        affiche3.chiffre2.Text = chiffre2h
                    End If
                    affiche3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        affiche3.chiffre3.Text = chiffre3d
                        affiche3.chiffre4.Text = chiffre1g
                        affiche3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            affiche3.chiffre3.Text = chiffre3d
                            affiche3.chiffre4.Text = chiffre1g
                        Else
                            affiche3.chiffre3.Text = chiffre1g
                            affiche3.chiffre4.Text = chiffre3d
                        End If
                        affiche3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affiche3.chiffre3.Text = chiffre3d
                            affiche3.chiffre4.Text = chiffre1g
                        Else
                            affiche3.chiffre3.Text = chiffre1g
                            affiche3.chiffre4.Text = chiffre3d
                        End If
                        affiche3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            affiche3.chiffre3.Text = chiffre3d
                            affiche3.chiffre4.Text = chiffre1g
                        Else
                            affiche3.chiffre3.Text = chiffre1g
                            affiche3.chiffre4.Text = chiffre3d
                        End If
                        affiche3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        affiche3.chiffre5.Text = chiffre4h
                        affiche3.chiffre6.Text = chiffre1b
                        affiche3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            affiche3.chiffre5.Text = chiffre4h
                            affiche3.chiffre6.Text = chiffre1b
                        Else
                            affiche3.chiffre5.Text = chiffre1b
                            affiche3.chiffre6.Text = chiffre4h
                        End If
                        affiche3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            affiche3.chiffre5.Text = chiffre4h
                            affiche3.chiffre6.Text = chiffre1b
                        Else
                            affiche3.chiffre5.Text = chiffre1b
                            affiche3.chiffre6.Text = chiffre4h
                        End If
                        affiche3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            affiche3.chiffre5.Text = chiffre4h
                            affiche3.chiffre6.Text = chiffre1b
                        Else
                            affiche3.chiffre5.Text = chiffre1b
                            affiche3.chiffre6.Text = chiffre4h
                        End If
                        affiche3.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are blanked here the same way as in the other two windows.
                If trd3 = 0 Then
                    affiche3.chiffre3.Text = "/"
                    affiche3.chiffre4.Text = "/"
                    affiche3.resultat2.Text = "/"
                    affiche3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    affiche3.chiffre5.Text = "/"
                    affiche3.chiffre6.Text = "/"
                    affiche3.resultat3.Text = "/"
                    affiche3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    affiche3.total.Text = "/"
                    affiche3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    affiche3.m1.Text = nombrechiffre & " x"
                    affiche3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        affiche3.m3.Text = nombrechiffre & " x"
                        affiche3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        affiche3.m5.Text = nombrechiffre & " x"
                        affiche3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The placed-piece counter rises by one for a drop that snapped on any of the three
        ' attempts. Drops that ended early through Exit Sub never reach this point, and compteur
        ' shows the running total as text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A release that matched nothing sends the piece back to triangle19_2's position. Enabled
        ' is left alone because no snap disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_3.Top = triangle19_2.Top
            triangle19_3.Left = triangle19_2.Left
        End If
    End Sub

End Class
