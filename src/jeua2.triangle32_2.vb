' Handles the mouse release on the draggable piece triangle32_2. It tries to lock the piece
' against a placed piece on one side, reads the placed pieces touching it, and opens a calculseul
' form built from the values it collected. Three placements are tried in a fixed order, each only
' if the earlier ones failed: to the right of a placed piece, to its left, then below it. Each
' attempt has its own flag group trgN/trdN/trhN. Placed pieces are the disabled controls of panel1
' named triangle<n>_<m>, and their keys pass through couleur_triangle and chiffrage by way of the
' shared variables couleur1, couleur, chiffre and chiffreg/chiffred/chiffreb. Every rejected drop
' puts the piece back at the position of triangle32_1.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

''' <summary>
''' Every rejection inside the scans ends with Exit Sub after moving the piece back, so no form
''' opens and the counter below stays unchanged. A drop that locks reaches the form and then the
''' counter. Flags and the chiffre1g/chiffre1d/chiffre1h values are reset at each release, so
''' nothing from an earlier drop of this piece carries into this one.
''' </summary>
Private Sub triangle32_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_2.MouseUpEvent


    ' Right button (2) hides this piece and shows triangle32_3 in its place, on top of the other
    ' controls. The placement checks below do not run for triangle32_2.
    If e.button = 2 Then
        triangle32_2.Visible = False
        triangle32_3.Visible = True
        triangle32_3.BringToFront()
        ' Leaving here also skips the flag reset below, so a right-click leaves the previous flags
        ' and values as they were.
        Exit Sub
    End If

    ' Only the left button (1) clears _mouseDown. Any button other than 1 or 2 still runs every
    ' placement check below.
    If e.button = 1 Then
        _mouseDown = False
    End If

    ' All nine flags start at 0. trg1, trg2 and trg3 record that the piece locked to the right of,
    ' to the left of, or below a placed piece. The trd and trh flags of the same number record
    ' that a second and a third neighbour were read for that case.
    trg1 = 0
    trd1 = 0
    trh1 = 0
    trg2 = 0
    trd2 = 0
    trh2 = 0
    trg3 = 0
    trd3 = 0
    trh3 = 0
    ' No other line of this handler assigns these three values. They are the piece's own operand
    ' in every pair written to the form below.
    chiffre1g = 1
    chiffre1d = 1
    chiffre1h = 1

    'vérifier si triangle ou pas sur socle

    For a = 1 To 61
        ' Only the odd suffixes 1, 3 and 5 are scanned, so no even-suffixed name such as
        ' triangle32_2 can be a candidate here, including this piece itself. With a from 1 to 61
        ' that makes 183 names, each compared against every control in panel1.
        For b = 1 To 5 Step 2

            ' For a = 7 and b = 3 this gives "triangle7_3". A name with no control behind it
            ' simply finds no match.
            triangle = "triangle" & a & "_" & b

            For Each ctrl In panel1.Controls
                If ctrl.Name = triangle Then
                    ' A candidate must already be placed (disabled). The drop must also be higher
                    ' than one piece height above socle1: with socle1.Top = 400 and
                    ' triangle1_1.Height = 50, this piece's Top must be less than 350. All three
                    ' attempts use this same test, so a lower drop locks nowhere and is sent back
                    ' at the end.
                    If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 skips the eight letters of "triangle", so
                        ' "triangle7_3" gives "7_3" and the key becomes "coul7_3d". The length of
                        ' 12 only caps how much of the suffix is taken.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        ' The test below reads couleur right after this call, so it depends on the
                        ' call having handled the key just stored in couleur1.
                        couleur_triangle()

                        ' The piece is accepted within 10 px either way of the slot 30 px to the
                        ' right of the candidate. Top 105 against ctrl.Top 100 gives 5. Left 138
                        ' against ctrl.Left 100 gives 138 - 130 = 8. Both are inside the range.
                        If triangle32_2.Top - ctrl.Top <= 10 And triangle32_2.Top - ctrl.Top >= -10 And triangle32_2.Left - (ctrl.Left + 30) <= 10 And triangle32_2.Left - (ctrl.Left + 30) >= -10 Then
                            ' Only couleur 1 or 4 accepts this side. Any other value rejects the
                            ' drop even though the position matched.
                            If couleur = 1 Or couleur = 4 Then

                                ' chiffrage is fed through chiffre and its result is read from
                                ' chiffred, so chiffre has to be set before the call.
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                chiffrage()
                                chiffre2d = chiffred
                                ' Snapping to the exact slot matters because the neighbour and
                                ' overlap checks below compare positions with =, not with the 10
                                ' px tolerance.
                                triangle32_2.Top = ctrl.Top
                                triangle32_2.Left = ctrl.Left + 30
                                ' Disabling the piece puts it in the same state the scans use to
                                ' recognise placed pieces.
                                triangle32_2.Enabled = False
                                ' The scan keeps running after a lock, so any later candidate is
                                ' tested against the snapped position.
                                trg1 = 1
                            Else

                                ' A matching position with the wrong couleur sends the piece back
                                ' to triangle32_1's position and ends the handler before any other
                                ' side is tried.
                                triangle32_2.Top = triangle32_1.Top
                                triangle32_2.Left = triangle32_1.Left

                                Exit Sub

                            End If
                        End If
                    End If
                End If
            Next
        Next
    Next

    ' The neighbour checks for the right-side case only run once the piece has locked there.
    If trg1 = 1 Then
        For c = 1 To 61
            For d = 1 To 5 Step 2

                triangle2 = "triangle" & c & "_" & d

                For Each ctrl2 In panel1.Controls
                    If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then
                            ' This neighbour sits 30 px further right, and it is read through its
                            ' key ending in g.
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            ' Exact equality is required. With the piece at Left 130, Top 100, the
                            ' neighbour must be at Left 160, Top 100.
                            If triangle32_2.Left + 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
                                ' couleur 3 or 4 accepts this neighbour. Otherwise the piece is
                                ' sent back and enabled again, undoing the lock made in the first
                                ' scan.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre3g keeps this neighbour's value for the second row of
                                    ' the form.
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left
                                    triangle32_2.Enabled = True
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
        For f = 1 To 61
            For g = 1 To 5 Step 2
                triangle3 = "triangle" & f & "_" & g
                For Each ctrl3 In panel1.Controls
                    If ctrl3.Name = triangle3 Then
                        If ctrl3.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()

                            ' The third candidate is a placed piece exactly 53 px higher at the
                            ' same Left. For this piece at Top 153, that is a piece at Top 100.
                            If triangle32_2.Top - 53 = ctrl3.Top And triangle32_2.Left = ctrl3.Left Then
                                ' couleur 2 or 4 accepts the piece above, read through its key
                                ' ending in b.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                    chiffrage()
                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left
                                    triangle32_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
    End If
    ' This overlap scan runs on every release, locked or not, and looks only at the even suffixes
    ' 2, 4 and 6. If a placed piece sits at exactly the same Top and Left, this piece is sent back
    ' and the handler ends, so no form opens and the counter is unchanged.
    For h = 1 To 61
        For i = 2 To 6 Step 2

            triangle4 = "triangle" & h & "_" & i
            For Each ctrl4 In panel1.Controls

                If ctrl4.Name = triangle4 Then
                    If ctrl4.Enabled = False Then
                        ' The name test stops the piece matching itself, since triangle32_2 has an
                        ' even suffix and is disabled once it locks.
                        If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then
                            triangle32_2.Enabled = True
                            triangle32_2.Top = triangle32_1.Top
                            triangle32_2.Left = triangle32_1.Left
                            triangle32_2.Enabled = True
                            Exit Sub
                        End If

                    End If
                End If

            Next
        Next
    Next

    ' The form is built only after the overlap scan has passed, so a drop rejected for overlap
    ' never leaves a form open.
    If trg1 = 1 Then

        ' A new calculseul form is created on each locked drop and shown before its labels are
        ' filled. The only reference to it is this local variable.
        Dim FORM_calculseul As calculseul = New calculseul
        FORM_calculseul.Show()

        'addition
        If operation = 1 Then
            ' For addition, the value read from the candidate's d key goes first and this piece's
            ' chiffre1g second.
            FORM_calculseul.chiffre1.Text = chiffre2d
            FORM_calculseul.chiffre2.Text = chiffre1g
            FORM_calculseul.signe1.Text = "+"
        ElseIf operation = 2 Then  'soustraction
            ' Subtraction puts the larger value first by the > test: chiffre2d = 3 and chiffre1g =
            ' 1 show as 3 - 1. On a tie the else branch puts chiffre1g first, which reads the
            ' same.
            If chiffre2d > chiffre1g Then
                FORM_calculseul.chiffre1.Text = chiffre2d
                FORM_calculseul.chiffre2.Text = chiffre1g
            Else
                FORM_calculseul.chiffre1.Text = chiffre1g
                FORM_calculseul.chiffre2.Text = chiffre2d
            End If
            FORM_calculseul.signe1.Text = "-"
        ElseIf operation = 3 Then  'multiplication
            ' Rnd returns values from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1 or 2
            ' and each order of the factors has an even chance. Randomize first reseeds from the
            ' system timer.
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
                FORM_calculseul.chiffre1.Text = chiffre2d
                FORM_calculseul.chiffre2.Text = chiffre1g
            Else
                FORM_calculseul.chiffre1.Text = chiffre1g
                FORM_calculseul.chiffre2.Text = chiffre2d
            End If
            FORM_calculseul.signe1.Text = "x"
        ElseIf operation = 4 Then  'division
            ' Division uses the same larger-first rule as subtraction, so the values 6 and 2 show
            ' as 6 : 2.
            If chiffre2d > chiffre1g Then
                FORM_calculseul.chiffre1.Text = chiffre2d
                FORM_calculseul.chiffre2.Text = chiffre1g
            Else
                FORM_calculseul.chiffre1.Text = chiffre1g
                FORM_calculseul.chiffre2.Text = chiffre2d
            End If
            FORM_calculseul.signe1.Text = ":"
        End If

        '******************OK
        If trd1 = 1 Then
            'addition
            If operation = 1 Then
                ' The second row is filled only when the neighbour to the right was read. It pairs
                ' that neighbour's g value with chiffre1d.
                FORM_calculseul.chiffre3.Text = chiffre3g
                FORM_calculseul.chiffre4.Text = chiffre1d
                FORM_calculseul.signe2.Text = "+"
            ElseIf operation = 2 Then  'soustraction
                If chiffre3g > chiffre1d Then
                    FORM_calculseul.chiffre3.Text = chiffre3g
                    FORM_calculseul.chiffre4.Text = chiffre1d
                Else
                    FORM_calculseul.chiffre3.Text = chiffre1d
                    FORM_calculseul.chiffre4.Text = chiffre3g
                End If
                FORM_calculseul.signe2.Text = "-"
            ElseIf operation = 3 Then  'multiplication
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    FORM_calculseul.chiffre3.Text = chiffre3g
                    FORM_calculseul.chiffre4.Text = chiffre1d
                Else
                    FORM_calculseul.chiffre3.Text = chiffre1d
                    FORM_calculseul.chiffre4.Text = chiffre3g
                End If
                FORM_calculseul.signe2.Text = "x"
            ElseIf operation = 4 Then  'division
                If chiffre3g > chiffre1d Then
                    FORM_calculseul.chiffre3.Text = chiffre3g
                    FORM_calculseul.chiffre4.Text = chiffre1d
                Else
                    FORM_calculseul.chiffre3.Text = chiffre1d
                    FORM_calculseul.chiffre4.Text = chiffre3g
                End If
                FORM_calculseul.signe2.Text = ":"
            End If
        End If
        '************************OK

        If trh1 = 1 Then
            'addition
            If operation = 1 Then
                ' The third row pairs the value of the piece above, read through its b key, with
                ' chiffre1h.
                FORM_calculseul.chiffre5.Text = chiffre4b
                FORM_calculseul.chiffre6.Text = chiffre1h
                FORM_calculseul.signe3.Text = "+"
            ElseIf operation = 2 Then  'soustraction
                If chiffre4b > chiffre1h Then
                    FORM_calculseul.chiffre5.Text = chiffre4b
                    FORM_calculseul.chiffre6.Text = chiffre1h
                Else
                    FORM_calculseul.chiffre5.Text = chiffre1h
                    FORM_calculseul.chiffre6.Text = chiffre4b
                End If
                FORM_calculseul.signe3.Text = "-"
            ElseIf operation = 3 Then  'multiplication
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    FORM_calculseul.chiffre5.Text = chiffre4b
                    FORM_calculseul.chiffre6.Text = chiffre1h
                Else
                    FORM_calculseul.chiffre5.Text = chiffre1h
                    FORM_calculseul.chiffre6.Text = chiffre4b
                End If
                FORM_calculseul.signe3.Text = "x"
            ElseIf operation = 4 Then  'division
                If chiffre4b > chiffre1h Then
                    FORM_calculseul.chiffre5.Text = chiffre4b
                    FORM_calculseul.chiffre6.Text = chiffre1h
                Else
                    FORM_calculseul.chiffre5.Text = chiffre1h
                    FORM_calculseul.chiffre6.Text = chiffre4b
                End If
                FORM_calculseul.signe3.Text = ":"
            End If
        End If

        'mise sur"/"** OK
        If trd1 = 0 Then
            ' A row with no neighbour shows "/" in both operands and in the result. Its result box
            ' is disabled so nothing can be entered there.
            FORM_calculseul.chiffre3.Text = "/"
            FORM_calculseul.chiffre4.Text = "/"
            FORM_calculseul.resultat2.Text = "/"
            FORM_calculseul.resultat2.Enabled = False
        End If

        If trh1 = 0 Then
            FORM_calculseul.chiffre5.Text = "/"
            FORM_calculseul.chiffre6.Text = "/"
            FORM_calculseul.resultat3.Text = "/"
            FORM_calculseul.resultat3.Enabled = False
        End If

        ' The total is disabled only when both extra rows are missing, so a drop that filled just
        ' the first row has no total to enter.
        If trd1 = 0 And trh1 = 0 Then
            FORM_calculseul.total.Text = "/"
            FORM_calculseul.total.Enabled = False
        End If

        'si le jeux est une table de multiplication
        If chiffremultiple = 1 Then
            ' In multiplication-table mode, labels m1 and m2 always get nombrechiffre followed by
            ' " x", for example "7 x". The labels of rows two and three are set only when those
            ' rows were filled.
            FORM_calculseul.m1.Text = nombrechiffre & " x"
            FORM_calculseul.m2.Text = nombrechiffre & " x"
            If trd1 = 1 Then
                FORM_calculseul.m3.Text = nombrechiffre & " x"
                FORM_calculseul.m4.Text = nombrechiffre & " x"
            End If
            If trh1 = 1 Then
                FORM_calculseul.m5.Text = nombrechiffre & " x"
                FORM_calculseul.m6.Text = nombrechiffre & " x"
            End If

        End If
    End If

    ' The left side is tried only when the right-side lock did not happen. A drop already locked
    ' by the first attempt skips everything down to the counter.
    If trg1 = 0 Then


        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()

                            ' This mirrors the first attempt. The slot is 30 px to the left of the
                            ' candidate, read through its g key, and accepted for couleur 3 or 4.
                            ' Left 68 against a candidate at Left 100 gives 68 - 70 = -2, which is
                            ' inside the tolerance.
                            If triangle32_2.Top - ctrl.Top <= 10 And triangle32_2.Top - ctrl.Top >= -10 And triangle32_2.Left - (ctrl.Left - 30) <= 10 And triangle32_2.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg

                                    triangle32_2.Top = ctrl.Top
                                    triangle32_2.Left = ctrl.Left - 30
                                    triangle32_2.Enabled = False
                                    trg2 = 1
                                    ' gauche is set only on this path. This handler never reads or
                                    ' clears it.
                                    gauche = 1

                                Else

                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        If trg2 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                ' With the piece on the left, its side neighbour is looked for 30
                                ' px further left through its d key and accepted for couleur 1 or
                                ' 4. The value is kept in chiffre3d.
                                If triangle32_2.Left - 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        triangle32_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg2 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' This is the same above-neighbour test as in the first attempt,
                                ' and it writes the same chiffre4b that feeds the third row.
                                If triangle32_2.Top - 53 = ctrl3.Top And triangle32_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1
                                    Else
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        triangle32_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap scan runs again, now on the position left by the left-side snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then
                                triangle32_2.Enabled = True
                                triangle32_2.Top = triangle32_1.Top
                                triangle32_2.Left = triangle32_1.Left
                                triangle32_2.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next
            Next
        Next


        'si la piece est mise sur la gauche du socle


        If trg2 = 1 Then

            ' The form layout matches the first attempt, mirrored. The first row pairs chiffre2g
            ' with chiffre1d, and the second row pairs chiffre3d with chiffre1g.
            Dim FORM_calculseul As calculseul = New calculseul
            FORM_calculseul.Show()

            'addition
            If operation = 1 Then
                FORM_calculseul.chiffre1.Text = chiffre2g
                FORM_calculseul.chiffre2.Text = chiffre1d
                FORM_calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then  'soustraction
                If chiffre2g > chiffre1d Then
                    FORM_calculseul.chiffre1.Text = chiffre2g
                    FORM_calculseul.chiffre2.Text = chiffre1d
                Else
                    FORM_calculseul.chiffre1.Text = chiffre1d
                    FORM_calculseul.chiffre2.Text = chiffre2g
                End If
                FORM_calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then  'multiplication
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    FORM_calculseul.chiffre1.Text = chiffre2g
                    FORM_calculseul.chiffre2.Text = chiffre1d
                Else
                    FORM_calculseul.chiffre1.Text = chiffre1d
                    FORM_calculseul.chiffre2.Text = chiffre2g
                End If
                FORM_calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then  'division
                If chiffre2g > chiffre1d Then
                    FORM_calculseul.chiffre1.Text = chiffre2g
                    FORM_calculseul.chiffre2.Text = chiffre1d
                Else
                    FORM_calculseul.chiffre1.Text = chiffre1d
                    FORM_calculseul.chiffre2.Text = chiffre2g
                End If
                FORM_calculseul.signe1.Text = ":"
            End If

            '******************OK
            If trd2 = 1 Then
                'addition
                If operation = 1 Then
                    FORM_calculseul.chiffre3.Text = chiffre3d
                    FORM_calculseul.chiffre4.Text = chiffre1g
                    FORM_calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then  'soustraction
                    If chiffre3d > chiffre1g Then
                        FORM_calculseul.chiffre3.Text = chiffre3d
                        FORM_calculseul.chiffre4.Text = chiffre1g
                    Else
                        FORM_calculseul.chiffre3.Text = chiffre1g
                        FORM_calculseul.chiffre4.Text = chiffre3d
                    End If
                    FORM_calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then  'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        FORM_calculseul.chiffre3.Text = chiffre3d
                        FORM_calculseul.chiffre4.Text = chiffre1g
                    Else
                        FORM_calculseul.chiffre3.Text = chiffre1g
                        FORM_calculseul.chiffre4.Text = chiffre3d
                    End If
                    FORM_calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then  'division
                    If chiffre3d > chiffre1g Then
                        FORM_calculseul.chiffre3.Text = chiffre3d
                        FORM_calculseul.chiffre4.Text = chiffre1g
                    Else
                        FORM_calculseul.chiffre3.Text = chiffre1g
                        FORM_calculseul.chiffre4.Text = chiffre3d
                    End If
                    FORM_calculseul.signe2.Text = ":"
                End If
            End If
            '************************OK

            If trh2 = 1 Then
                'addition
                If operation = 1 Then
                    FORM_calculseul.chiffre5.Text = chiffre4b
                    FORM_calculseul.chiffre6.Text = chiffre1h
                    FORM_calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then  'soustraction
                    If chiffre4b > chiffre1h Then
                        FORM_calculseul.chiffre5.Text = chiffre4b
                        FORM_calculseul.chiffre6.Text = chiffre1h
                    Else
                        FORM_calculseul.chiffre5.Text = chiffre1h
                        FORM_calculseul.chiffre6.Text = chiffre4b
                    End If
                    FORM_calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then  'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        FORM_calculseul.chiffre5.Text = chiffre4b
                        FORM_calculseul.chiffre6.Text = chiffre1h
                    Else
                        FORM_calculseul.chiffre5.Text = chiffre1h
                        FORM_calculseul.chiffre6.Text = chiffre4b
                    End If
                    FORM_calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then  'division
                    If chiffre4b > chiffre1h Then
                        FORM_calculseul.chiffre5.Text = chiffre4b
                        FORM_calculseul.chiffre6.Text = chiffre1h
                    Else
                        FORM_calculseul.chiffre5.Text = chiffre1h
                        FORM_calculseul.chiffre6.Text = chiffre4b
                    End If
                    FORM_calculseul.signe3.Text = ":"
                End If
            End If

            'mise sur"/"** OK
            If trd2 = 0 Then
                FORM_calculseul.chiffre3.Text = "/"
                FORM_calculseul.chiffre4.Text = "/"
                FORM_calculseul.resultat2.Text = "/"
                FORM_calculseul.resultat2.Enabled = False
            End If

            If trh2 = 0 Then
                FORM_calculseul.chiffre5.Text = "/"
                FORM_calculseul.chiffre6.Text = "/"
                FORM_calculseul.resultat3.Text = "/"
                FORM_calculseul.resultat3.Enabled = False
            End If

            If trd2 = 0 And trh2 = 0 Then
                FORM_calculseul.total.Text = "/"
                FORM_calculseul.total.Enabled = False
            End If

            'si le jeux est une table de multiplication
            If chiffremultiple = 1 Then
                FORM_calculseul.m1.Text = nombrechiffre & " x"
                FORM_calculseul.m2.Text = nombrechiffre & " x"
                If trd2 = 1 Then
                    FORM_calculseul.m3.Text = nombrechiffre & " x"
                    FORM_calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh2 = 1 Then
                    FORM_calculseul.m5.Text = nombrechiffre & " x"
                    FORM_calculseul.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' ********************************** verif au dessus jusqu ici ********************************************
        If trg1 = 0 And trg2 = 0 Then
            ' The below attempt runs only when neither side lock happened. The trg1 part of the
            ' test is already implied by the enclosing block.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The slot is 53 px below the candidate at the same Left. A drop
                                ' at Top 158 against a candidate at Top 100 gives 158 - 100 - 53 =
                                ' 5, inside the 10 px tolerance.
                                If triangle32_2.Top - ctrl.Top - 53 <= 10 And triangle32_2.Top - ctrl.Top - 53 >= -10 And triangle32_2.Left - ctrl.Left <= 10 And triangle32_2.Left - ctrl.Left >= -10 Then
                                    ' The candidate's b key must give couleur 2 or 4. The piece
                                    ' then snaps to 53 px below the candidate.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle32_2.Top = ctrl.Top + 53
                                        triangle32_2.Left = ctrl.Left
                                        triangle32_2.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Once hanging below, the piece looks for side neighbours in
                                    ' both directions. A piece 30 px to the left, read through its
                                    ' d key (couleur 1 or 4), feeds the second row.
                                    If triangle32_2.Left - 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' A piece 30 px to the right, read through its g key (couleur
                                    ' 3 or 4), feeds the third row. Its value goes into chiffre4g
                                    ' rather than chiffre4b.
                                    If triangle32_2.Left + 30 = ctrl3.Left And triangle32_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap scan runs once more, on the position left by the below snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And ctrl4.Name <> "triangle32_2" Then
                                    triangle32_2.Enabled = True
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left
                                    triangle32_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next


            If trg3 = 1 Then

                Dim FORM_calculseul As calculseul = New calculseul
                FORM_calculseul.Show()

                'addition
                If operation = 1 Then
                    ' In this case the first row pairs the candidate's b value with chiffre1h. The
                    ' other rows pair chiffre3d with chiffre1g and chiffre4g with chiffre1d.
                    FORM_calculseul.chiffre1.Text = chiffre2b
                    FORM_calculseul.chiffre2.Text = chiffre1h
                    FORM_calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then  'soustraction
                    If chiffre2b > chiffre1h Then
                        FORM_calculseul.chiffre1.Text = chiffre2b
                        FORM_calculseul.chiffre2.Text = chiffre1h
                    Else
                        FORM_calculseul.chiffre1.Text = chiffre1h
                        FORM_calculseul.chiffre2.Text = chiffre2b
                    End If
                    FORM_calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then  'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        FORM_calculseul.chiffre1.Text = chiffre2b
                        FORM_calculseul.chiffre2.Text = chiffre1h
                    Else
                        FORM_calculseul.chiffre1.Text = chiffre1h
                        FORM_calculseul.chiffre2.Text = chiffre2b
                    End If
                    FORM_calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then  'division
                    If chiffre2b > chiffre1h Then
                        FORM_calculseul.chiffre1.Text = chiffre2b
                        FORM_calculseul.chiffre2.Text = chiffre1h
                    Else
                        FORM_calculseul.chiffre1.Text = chiffre1h
                        FORM_calculseul.chiffre2.Text = chiffre2b
                    End If
                    FORM_calculseul.signe1.Text = ":"
                End If

                '******************OK
                If trd3 = 1 Then
                    'addition
                    If operation = 1 Then
                        FORM_calculseul.chiffre3.Text = chiffre3d
                        FORM_calculseul.chiffre4.Text = chiffre1g
                        FORM_calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then  'soustraction
                        If chiffre3d > chiffre1g Then
                            FORM_calculseul.chiffre3.Text = chiffre3d
                            FORM_calculseul.chiffre4.Text = chiffre1g
                        Else
                            FORM_calculseul.chiffre3.Text = chiffre1g
                            FORM_calculseul.chiffre4.Text = chiffre3d
                        End If
                        FORM_calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then  'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            FORM_calculseul.chiffre3.Text = chiffre3d
                            FORM_calculseul.chiffre4.Text = chiffre1g
                        Else
                            FORM_calculseul.chiffre3.Text = chiffre1g
                            FORM_calculseul.chiffre4.Text = chiffre3d
                        End If
                        FORM_calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then  'division
                        If chiffre3d > chiffre1g Then
                            FORM_calculseul.chiffre3.Text = chiffre3d
                            FORM_calculseul.chiffre4.Text = chiffre1g
                        Else
                            FORM_calculseul.chiffre3.Text = chiffre1g
                            FORM_calculseul.chiffre4.Text = chiffre3d
                        End If
                        FORM_calculseul.signe2.Text = ":"
                    End If
                End If
                '************************OK

                If trh3 = 1 Then
                    'addition
                    If operation = 1 Then
                        FORM_calculseul.chiffre5.Text = chiffre4g
                        FORM_calculseul.chiffre6.Text = chiffre1d
                        FORM_calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then  'soustraction
                        If chiffre4g > chiffre1d Then
                            FORM_calculseul.chiffre5.Text = chiffre4g
                            FORM_calculseul.chiffre6.Text = chiffre1d
                        Else
                            FORM_calculseul.chiffre5.Text = chiffre1d
                            FORM_calculseul.chiffre6.Text = chiffre4g
                        End If
                        FORM_calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then  'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            FORM_calculseul.chiffre5.Text = chiffre4g
                            FORM_calculseul.chiffre6.Text = chiffre1d
                        Else
                            FORM_calculseul.chiffre5.Text = chiffre1d
                            FORM_calculseul.chiffre6.Text = chiffre4g
                        End If
                        FORM_calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then  'division
                        If chiffre4g > chiffre1d Then
                            FORM_calculseul.chiffre5.Text = chiffre4g
                            FORM_calculseul.chiffre6.Text = chiffre1d
                        Else
                            FORM_calculseul.chiffre5.Text = chiffre1d
                            FORM_calculseul.chiffre6.Text = chiffre4g
                        End If
                        FORM_calculseul.signe3.Text = ":"
                    End If
                End If

                'mise sur"/"** OK
                If trd3 = 0 Then
                    FORM_calculseul.chiffre3.Text = "/"
                    FORM_calculseul.chiffre4.Text = "/"
                    FORM_calculseul.resultat2.Text = "/"
                    FORM_calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    FORM_calculseul.chiffre5.Text = "/"
                    FORM_calculseul.chiffre6.Text = "/"
                    FORM_calculseul.resultat3.Text = "/"
                    FORM_calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    FORM_calculseul.total.Text = "/"
                    FORM_calculseul.total.Enabled = False
                End If

                'si le jeux est une table de multiplication
                If chiffremultiple = 1 Then
                    FORM_calculseul.m1.Text = nombrechiffre & " x"
                    FORM_calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        FORM_calculseul.m3.Text = nombrechiffre & " x"
                        FORM_calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        FORM_calculseul.m5.Text = nombrechiffre & " x"
                        FORM_calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
    End If
    ' No lock was made on any side, either because no position matched or because the drop was not
    ' high enough above socle1. The piece goes back to triangle32_1's position, and Enabled is
    ' left as it was.
    If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
        triangle32_2.Top = triangle32_1.Top
        triangle32_2.Left = triangle32_1.Left
    End If

    If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
        ' Only locked drops are counted. Paths that leave through Exit Sub never reach this line,
        ' so a piece sent back after a lock adds nothing.
        compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
    End If
End Sub

End Class
