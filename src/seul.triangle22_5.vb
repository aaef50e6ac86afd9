' Handles the release of the draggable piece triangle22_5 over Panel1. It tries to snap the piece
' beside or above an already placed, disabled piece, trying three positions in a fixed order:
' right of a piece, then left of one, then above one. Touching sides must pass a colour test:
' couleur1 or chiffre is set, then couleur_triangle or chiffrage is called, and couleur or
' chiffreg/chiffred/chiffreh is read back. Any colour mismatch, or landing exactly on a placed
' piece, sends the piece to where triangle22_2 sits and ends the handler. A successful snap opens
' a new calculseul form with up to three arithmetic rows, then raises the placement counter.
Imports System.Media
Imports System.Runtime.InteropServices
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Releasing triangle22_5 tries to place it on the board. The right button swaps it for
    ''' triangle22_6, and the left button ends the drag. The placement checks below do not run after
    ''' a right release.
    ''' </summary>
    Private Sub triangle22_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_5.MouseUpEvent
        If e.button = 2 Then
            triangle22_5.Visible = False
            triangle22_6.Visible = True
            ' BringToFront raises triangle22_6 to the top of its container's z-order, so it is not
            ' drawn under pieces already on the board.
            triangle22_6.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. Any button other than 1 or 2 leaves it
        ' as it was but still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These nine flags are not declared in this handler, so they keep their values between
        ' calls. Resetting them here stops an earlier drop from opening a form or raising the
        ' counter. The g, d and h flags of each group record the first, second and third neighbour
        ' found for that group.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        'triangle1_1
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 5
        ' The outer pair of loops builds the names triangle1_2, triangle1_4, triangle1_6 up to
        ' triangle61_6, which is 183 even-suffix names. For each name it scans every control in
        ' Panel1, so the work grows with names times controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which is how this handler marks a snapped
                        ' piece. It must also sit higher than socle1.Top minus the height of
                        ' triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' at most 12 characters. For example, "triangle5_4" gives "5_4", so
                            ' couleur1 becomes "coul5_4d". couleur1 must be set before
                            ' couleur_triangle is called, because the result is read from couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()
                            ' This is a tolerance of ten in each direction around the spot just
                            ' right of the anchor. Example: the anchor is at Left 200, Top 100, so
                            ' the target Left is 230. A drop at Left 235, Top 95 gives differences
                            ' 5 and -5 and matches. A drop at Left 245 gives 15 and does not.
                            If triangle22_5.Top - ctrl.Top <= 10 And triangle22_5.Top - ctrl.Top >= -10 And (triangle22_5.Left - (ctrl.Left + 30) <= 10 And triangle22_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d side must give couleur 3 or 4. Any other value
                                ' sends the piece back and exits at once, with no form and no
                                ' count. The first near anchor with a wrong colour ends the
                                ' search, even if a later anchor would have fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and its answer is taken from
                                    ' chiffred. It is copied into chiffre2d right away, because
                                    ' later chiffrage calls use the same result fields.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' tests below use exact equality. If several anchors fall
                                    ' inside the tolerance, the last one in loop order decides the
                                    ' final position.
                                    triangle22_5.Top = ctrl.Top
                                    triangle22_5.Left = ctrl.Left + 30
                                    ' A disabled piece counts as placed for every later drop,
                                    ' because all the searches test Enabled = False.
                                    triangle22_5.Enabled = False
                                    trg1 = 1
                                Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' The neighbour passes run only after a snap. They use exact equality because snapped
        ' pieces always sit at exact multiples of the 30 and 53 offsets.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' This looks for a placed piece exactly 30 to the right on the
                                ' same Top. Its g side must give couleur 1 or 4. A mismatch
                                ' re-enables the piece, returns it and exits, so the earlier snap
                                ' is undone.
                                If triangle22_5.Left + 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre3g keeps the right neighbour's g-side number for
                                        ' row 2. If no such neighbour exists, trd1 stays 0 and row
                                        ' 2 is blanked later.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : triangle22_5.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next


        End If
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                ' This looks for a placed piece exactly 53 lower with the same
                                ' Left. Its h side must give couleur 2 or 4, and its number goes
                                ' to chiffre4h for row 3.
                                If triangle22_5.Top + 53 = ctrl3.Top And triangle22_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : triangle22_5.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        'dessus
        For h = 1 To 61
            ' This pass builds odd-suffix names with 1, 3 and 5. That set includes triangle22_5
            ' itself (h = 22, i = 5), which is why the name test below excludes it. The pass runs
            ' whether or not trg1 is set.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' This uses exact coordinates only. A drop that lands exactly on a
                            ' placed odd-suffix piece is rejected, and because of the Exit Sub no
                            ' form is opened and no count is added.
                            If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                triangle22_5.Enabled = True
                                triangle22_5.Top = triangle22_2.Top
                                triangle22_5.Left = triangle22_2.Left
                                triangle22_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next

        Next
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each successful placement. Timer2
            ' is started and valide.Text is set to "1" at the same moment.
            Dim ctherset As New calculseul
            ctherset.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sign and the operand order for each row: 1 is "+", 2 is "-"
            ' with the larger value first, 3 is "x" in random order, and 4 is ":" with the larger
            ' value first.
            If operation = 1 Then
                ctherset.chiffre1.Text = chiffre2d
                ctherset.chiffre2.Text = chiffre1g
                ctherset.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 3 and chiffre1g = 2 gives chiffre1 "3", chiffre2 "2". When
                ' the values are equal the Else branch runs, but both orders show the same
                ' numbers.
                If chiffre2d > chiffre1g Then
                    ctherset.chiffre1.Text = chiffre2d
                    ctherset.chiffre2.Text = chiffre1g
                Else
                    ctherset.chiffre1.Text = chiffre1g
                    ctherset.chiffre2.Text = chiffre2d

                End If
                ctherset.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to, but not including, 1. So 2 * Rnd() + 1 lies
                ' from 1 up to 3, and Int gives 1 or 2, which picks one of the two operand orders.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    ctherset.chiffre1.Text = chiffre2d
                    ctherset.chiffre2.Text = chiffre1g

                Else
                    ctherset.chiffre1.Text = chiffre1g
                    ctherset.chiffre2.Text = chiffre2d
                End If
                ctherset.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger value is also placed first. This uses the same >
                ' comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    ctherset.chiffre1.Text = chiffre2d
                    ctherset.chiffre2.Text = chiffre1g
                Else
                    ctherset.chiffre1.Text = chiffre1g
                    ctherset.chiffre2.Text = chiffre2d

                End If
                ctherset.signe1.Text = ":"

            End If
            ' Row 2 is filled only when a right neighbour was matched. It pairs that neighbour's g
            ' number with chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    ctherset.chiffre3.Text = chiffre3g
                    ctherset.chiffre4.Text = chiffre1d
                    ctherset.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        ctherset.chiffre3.Text = chiffre3g
                        ctherset.chiffre4.Text = chiffre1d
                    Else
                        ctherset.chiffre3.Text = chiffre1d
                        ctherset.chiffre4.Text = chiffre3g
                    End If
                    ctherset.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ctherset.chiffre3.Text = chiffre3g
                        ctherset.chiffre4.Text = chiffre1d

                    Else
                        ctherset.chiffre3.Text = chiffre1d
                        ctherset.chiffre4.Text = chiffre3g
                    End If
                    ctherset.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        ctherset.chiffre3.Text = chiffre3g
                        ctherset.chiffre4.Text = chiffre1d
                    Else
                        ctherset.chiffre3.Text = chiffre1d
                        ctherset.chiffre4.Text = chiffre3g
                    End If
                    ctherset.signe2.Text = ":"

                End If
            End If
            ' Row 3 pairs the number of the piece below with chiffre1b, the dragged piece's b
            ' side.
            If trh1 = 1 Then

                If operation = 1 Then
                    ctherset.chiffre5.Text = chiffre4h
                    ctherset.chiffre6.Text = chiffre1b
                    ctherset.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        ctherset.chiffre5.Text = chiffre4h
                        ctherset.chiffre6.Text = chiffre1b
                    Else
                        ctherset.chiffre5.Text = chiffre1b
                        ctherset.chiffre6.Text = chiffre4h
                    End If
                    ctherset.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ctherset.chiffre5.Text = chiffre4h
                        ctherset.chiffre6.Text = chiffre1b

                    Else
                        ctherset.chiffre5.Text = chiffre1b
                        ctherset.chiffre6.Text = chiffre4h

                    End If
                    ctherset.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        ctherset.chiffre5.Text = chiffre4h
                        ctherset.chiffre6.Text = chiffre1b
                    Else
                        ctherset.chiffre5.Text = chiffre1b
                        ctherset.chiffre6.Text = chiffre4h
                    End If
                    ctherset.signe3.Text = ":"

                End If
            End If
            ' A row without a neighbour shows "/" in both operands and in its result, and that
            ' result control is disabled.
            If trd1 = 0 Then
                ctherset.chiffre3.Text = "/"
                ctherset.chiffre4.Text = "/"
                ctherset.resultat2.Text = "/"
                ctherset.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                ctherset.chiffre5.Text = "/"
                ctherset.chiffre6.Text = "/"
                ctherset.resultat3.Text = "/"
                ctherset.resultat3.Enabled = False
            End If
            ' Row 1 is always present after a snap, so total is disabled only when rows 2 and 3
            ' are both missing.
            If trd1 = 0 And trh1 = 0 Then
                ctherset.total.Text = "/"
                ctherset.total.Enabled = False
            End If
            'chiffre multiple + x
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each active row's m labels show nombrechiffre
                ' followed by " x". Rows 2 and 3 get them only if their neighbour was matched.
                ctherset.m1.Text = nombrechiffre & " x"
                ctherset.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    ctherset.m3.Text = nombrechiffre & " x"
                    ctherset.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    ctherset.m5.Text = nombrechiffre & " x"
                    ctherset.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The left-of search runs only when no right-of snap happened. At this point the piece is
        ' still at its drop position.
        If trg1 = 0 Then
            '---------------------triangle1_2-------------------------------'
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' This is the same ten-unit tolerance, now around the spot 30 to
                                ' the left of the anchor. Example: an anchor at Left 200 gives a
                                ' target of 170, so drops from Left 160 to 180 on a close Top
                                ' match.
                                If triangle22_5.Top - ctrl.Top <= 10 And triangle22_5.Top - ctrl.Top >= -10 And triangle22_5.Left - (ctrl.Left - 30) <= 10 And triangle22_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor is to the right, so its g side is tested. It
                                    ' must give couleur 1 or 4, and its number goes to chiffre2g
                                    ' to pair with chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_5.Top = ctrl.Top
                                        triangle22_5.Left = ctrl.Left - 30
                                        triangle22_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. This handler does
                                        ' not read it afterwards.
                                        gauche = 1
                                    Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The second neighbour sits exactly 30 to the left on the same Top. Its d side must
            ' give couleur 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle22_5.Left - 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : triangle22_5.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If
            ' The test for a piece below is the same as in the first group: exactly 53 lower, h
            ' side with couleur 2 or 4, number into chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle22_5.Top + 53 = ctrl3.Top And triangle22_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : triangle22_5.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The overlap check runs again, now on the snapped position, or on the drop position
            ' if nothing snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                    triangle22_5.Enabled = True
                                    triangle22_5.Top = triangle22_2.Top
                                    triangle22_5.Left = triangle22_2.Left
                                    triangle22_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' Rows in this group are mirrored from the first group: row 1 pairs chiffre2g with
            ' chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim ctherset As New calculseul
                ctherset.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ctherset.chiffre1.Text = chiffre2g
                    ctherset.chiffre2.Text = chiffre1d
                    ctherset.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        ctherset.chiffre1.Text = chiffre2g
                        ctherset.chiffre2.Text = chiffre1d
                    Else
                        ctherset.chiffre1.Text = chiffre1d
                        ctherset.chiffre2.Text = chiffre2g

                    End If
                    ctherset.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        ctherset.chiffre1.Text = chiffre2g
                        ctherset.chiffre2.Text = chiffre1d

                    Else
                        ctherset.chiffre1.Text = chiffre1d
                        ctherset.chiffre2.Text = chiffre2g

                    End If
                    ctherset.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ctherset.chiffre1.Text = chiffre2g
                        ctherset.chiffre2.Text = chiffre1d
                    Else
                        ctherset.chiffre1.Text = chiffre1d
                        ctherset.chiffre2.Text = chiffre2g

                    End If
                    ctherset.signe1.Text = ":"

                End If
                ' Row 2 here takes the left neighbour's d number and the dragged piece's g number.
                ' Order and sign follow operation as in row 1.
                If trd2 = 1 Then

                    If operation = 1 Then
                        ctherset.chiffre3.Text = chiffre3d
                        ctherset.chiffre4.Text = chiffre1g
                        ctherset.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ctherset.chiffre3.Text = chiffre3d
                            ctherset.chiffre4.Text = chiffre1g
                        Else
                            ctherset.chiffre3.Text = chiffre1g
                            ctherset.chiffre4.Text = chiffre3d
                        End If
                        ctherset.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ctherset.chiffre3.Text = chiffre3d
                            ctherset.chiffre4.Text = chiffre1g

                        Else
                            ctherset.chiffre3.Text = chiffre1g
                            ctherset.chiffre4.Text = chiffre3d

                        End If
                        ctherset.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ctherset.chiffre3.Text = chiffre3d
                            ctherset.chiffre4.Text = chiffre1g
                        Else
                            ctherset.chiffre3.Text = chiffre1g
                            ctherset.chiffre4.Text = chiffre3d

                        End If
                        ctherset.signe2.Text = ":"

                    End If
                End If
                ' Row 3 is built exactly as in the first group, from chiffre4h and chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        ctherset.chiffre5.Text = chiffre4h
                        ctherset.chiffre6.Text = chiffre1b
                        ctherset.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ctherset.chiffre5.Text = chiffre4h
                            ctherset.chiffre6.Text = chiffre1b
                        Else
                            ctherset.chiffre5.Text = chiffre1b
                            ctherset.chiffre6.Text = chiffre4h
                        End If
                        ctherset.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            ctherset.chiffre5.Text = chiffre4h
                            ctherset.chiffre6.Text = chiffre1b

                        Else
                            ctherset.chiffre5.Text = chiffre1b
                            ctherset.chiffre6.Text = chiffre4h

                        End If
                        ctherset.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ctherset.chiffre5.Text = chiffre4h
                            ctherset.chiffre6.Text = chiffre1b
                        Else
                            ctherset.chiffre5.Text = chiffre1b
                            ctherset.chiffre6.Text = chiffre4h
                        End If
                        ctherset.signe3.Text = ":"

                    End If
                End If
                ' The placeholder and disable rules are the same as in the first group, using this
                ' group's trd2 and trh2 flags.
                If trd2 = 0 Then
                    ctherset.chiffre3.Text = "/"
                    ctherset.chiffre4.Text = "/"
                    ctherset.resultat2.Text = "/"
                    ctherset.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ctherset.chiffre5.Text = "/"
                    ctherset.chiffre6.Text = "/"
                    ctherset.resultat3.Text = "/"
                    ctherset.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    ctherset.total.Text = "/"
                    ctherset.total.Enabled = False
                End If
                'chiffre multiple + x
                If chiffremultiple = 1 Then
                    ctherset.m1.Text = nombrechiffre & " x"
                    ctherset.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ctherset.m3.Text = nombrechiffre & " x"
                        ctherset.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        ctherset.m5.Text = nombrechiffre & " x"
                        ctherset.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third search runs only when neither side search snapped. It places the piece above
        ' an anchor.
        If trg1 = 0 And trg2 = 0 Then


            '------------ttriangle_3------------------------'
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' Top - ctrl.Top + 53 is near zero when the piece sits about 53
                                ' above the anchor. Example: an anchor at Top 300 with a drop at
                                ' Top 250 gives 250 - 300 + 53 = 3, which is inside the ±10 range.
                                If triangle22_5.Top - ctrl.Top + 53 <= 10 And triangle22_5.Top - ctrl.Top + 53 >= -10 And triangle22_5.Left - ctrl.Left <= 10 And triangle22_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is snapped 53 above the anchor with the same
                                        ' Left. The anchor's h side, which needed couleur 2 or 4,
                                        ' gives chiffre2h to pair with chiffre1b.
                                        triangle22_5.Top = ctrl.Top - 53
                                        triangle22_5.Left = ctrl.Left
                                        triangle22_5.Enabled = False
                                        trg3 = 1
                                    Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' This looks for a piece exactly 30 to the left on the same Top. Its d side must give
            ' couleur 3 or 4, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle22_5.Left - 30 = ctrl2.Left And triangle22_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : triangle22_5.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This looks for a piece exactly 30 to the right on the same Top. Its g side must give
            ' couleur 1 or 4. A mismatch returns the piece and exits, like every other neighbour
            ' test.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle22_5.Left + 30 = ctrl3.Left And triangle22_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else : triangle22_5.Top = triangle22_2.Top : triangle22_5.Left = triangle22_2.Left : triangle22_5.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            'dessus
            For h = 1 To 61
                ' This is the same odd-suffix overlap pass as before. It excludes the dragged
                ' piece by name and rejects an exact landing on a placed piece.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle22_5.Top = ctrl4.Top And triangle22_5.Left = ctrl4.Left And ctrl4.Name <> "triangle22_5" Then
                                    triangle22_5.Enabled = True
                                    triangle22_5.Top = triangle22_2.Top
                                    triangle22_5.Left = triangle22_2.Left
                                    triangle22_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Row 1 of this form pairs the number of the anchor below with the dragged piece's b
            ' side. The remaining rows follow the same order and sign rules as the other groups.
            If trg3 = 1 Then
                Dim cthreset As New calculseul
                cthreset.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    cthreset.chiffre1.Text = chiffre2h
                    cthreset.chiffre2.Text = chiffre1b
                    cthreset.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        cthreset.chiffre1.Text = chiffre2h
                        cthreset.chiffre2.Text = chiffre1b
                    Else
                        cthreset.chiffre1.Text = chiffre1b
                        cthreset.chiffre2.Text = chiffre2h

                    End If
                    cthreset.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cthreset.chiffre1.Text = chiffre2h
                        cthreset.chiffre2.Text = chiffre1b

                    Else
                        cthreset.chiffre1.Text = chiffre1b
                        cthreset.chiffre2.Text = chiffre2h

                    End If
                    cthreset.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cthreset.chiffre1.Text = chiffre2h
                        cthreset.chiffre2.Text = chiffre1b
                    Else
                        cthreset.chiffre1.Text = chiffre1b
                        cthreset.chiffre2.Text = chiffre2h

                    End If
                    cthreset.signe1.Text = ":"

                End If
                ' Row 2 here pairs chiffre3d with chiffre1g, using the same four operation cases.
                If trd3 = 1 Then

                    If operation = 1 Then
                        cthreset.chiffre3.Text = chiffre3d
                        cthreset.chiffre4.Text = chiffre1g
                        cthreset.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cthreset.chiffre3.Text = chiffre3d
                            cthreset.chiffre4.Text = chiffre1g
                        Else
                            cthreset.chiffre3.Text = chiffre1g
                            cthreset.chiffre4.Text = chiffre3d
                        End If
                        cthreset.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cthreset.chiffre3.Text = chiffre3d
                            cthreset.chiffre4.Text = chiffre1g

                        Else
                            cthreset.chiffre3.Text = chiffre1g
                            cthreset.chiffre4.Text = chiffre3d

                        End If
                        cthreset.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cthreset.chiffre3.Text = chiffre3d
                            cthreset.chiffre4.Text = chiffre1g
                        Else
                            cthreset.chiffre3.Text = chiffre1g
                            cthreset.chiffre4.Text = chiffre3d

                        End If
                        cthreset.signe2.Text = ":"

                    End If
                End If
                ' This row 3 block is built the same way as in the other groups.
                If trh3 = 1 Then

                    If operation = 1 Then
                        cthreset.chiffre5.Text = chiffre4h
                        cthreset.chiffre6.Text = chiffre1b
                        cthreset.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cthreset.chiffre5.Text = chiffre4h
                            cthreset.chiffre6.Text = chiffre1b
                        Else
                            cthreset.chiffre5.Text = chiffre1b
                            cthreset.chiffre6.Text = chiffre4h
                        End If
                        cthreset.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cthreset.chiffre5.Text = chiffre4h
                            cthreset.chiffre6.Text = chiffre1b

                        Else
                            cthreset.chiffre5.Text = chiffre1b
                            cthreset.chiffre6.Text = chiffre4h

                        End If
                        cthreset.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cthreset.chiffre5.Text = chiffre4h
                            cthreset.chiffre6.Text = chiffre1b
                        Else
                            cthreset.chiffre5.Text = chiffre1b
                            cthreset.chiffre6.Text = chiffre4h
                        End If
                        cthreset.signe3.Text = ":"

                    End If
                End If
                ' Rows with their flag at 0 are blanked and disabled, following the same rules as
                ' the earlier groups.
                If trd3 = 0 Then
                    cthreset.chiffre3.Text = "/"
                    cthreset.chiffre4.Text = "/"
                    cthreset.resultat2.Text = "/"
                    cthreset.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cthreset.chiffre5.Text = "/"
                    cthreset.chiffre6.Text = "/"
                    cthreset.resultat3.Text = "/"
                    cthreset.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cthreset.total.Text = "/"
                    cthreset.total.Enabled = False
                End If
                'chiffre multiple + x
                If chiffremultiple = 1 Then
                    cthreset.m1.Text = nombrechiffre & " x"
                    cthreset.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cthreset.m3.Text = nombrechiffre & " x"
                        cthreset.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        cthreset.m5.Text = nombrechiffre & " x"
                        cthreset.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The counter rises once per snap, and only when the handler reaches this point. Every
        ' Exit Sub above skips it, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
        ' When no anchor was found in any of the three searches, the piece goes to where
        ' triangle22_2 sits. It keeps its Enabled state, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_5.Top = triangle22_2.Top
            triangle22_5.Left = triangle22_2.Left
        End If

    End Sub

End Class
