' Handles releasing the mouse over the triangle48_1 piece on a Windows Forms form. The right
' button swaps it for the triangle48_2 face. The left button tries to lock it beside a piece
' already placed in Panel1, then opens a calculseul form with arithmetic exercises built from the
' numbers on the touching edges. Placement is tried in up to three phases, each only if the
' earlier ones found no anchor: an anchor 30 px to the left, then one 30 px to the right, then one
' 53 px below. Each phase snaps the piece, looks for more neighbours at exact offsets and rejects
' overlaps with odd-numbered pieces before it fills the form. Placed pieces are marked by Enabled
' = False, and values pass between steps through shared fields filled by couleur_triangle and
' chiffrage; any rejected drop moves the piece back to triangle48_2's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The handler returns nothing; its results are side effects. It changes the piece's position
    ''' and Enabled state, the flags saying which neighbours matched, the values read from
    ''' neighbours, at most one new calculseul form and the compteur label. Every rejection path
    ''' moves the piece to triangle48_2's Top and Left, and those that use Exit Sub also skip the
    ''' counter and the form.
    ''' </summary>
    Private Sub triangle48_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_1.MouseUpEvent

        ' The right button swaps the shown face to triangle48_2. The placement checks below do not
        ' run.
        If e.button = 2 Then
            triangle48_1.Visible = False
            triangle48_2.Visible = True
            ' BringToFront puts triangle48_2 above any overlapping controls, and triangle48_1
            ' keeps its position and Enabled state while hidden.
            triangle48_2.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a button other than left or right still runs all
        ' the placement checks below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        '############################################# juste gauche et juste droit
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers on this piece's own edges: chiffre1g is paired with a neighbour lying to the
        ' left, chiffre1d with one to the right, and chiffre1b with one below. Each is matched
        ' with the value read from the touching neighbour when the form is filled.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 4

        '################################################entre gauche et droit
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Panel1.Controls holds only the controls placed directly in Panel1, so pieces in
                ' any other container never match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Enabled = False is how a placed piece is recognised, and this handler
                        ' sets it on a successful snap. The Top bound limits anchors to pieces
                        ' high enough above socle1. For example, with socle1.Top at 500 and a
                        ' triangle1_1 height of 53, a piece at Top 440 qualifies and one at Top
                        ' 450 does not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives "12_4" and couleur1 becomes
                            ' "coul12_4d". The trailing letter matches the suffix of the chiffre
                            ' field the value is stored in: d here, g or h in the other scans.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' before it. The same key string is then reused as chiffre for
                            ' chiffrage.
                            couleur_triangle()
                            ' This is a tolerance snap: both offsets must lie within ±10 px. An
                            ' anchor at Left 200, Top 100 expects this piece at Left 230. A drop
                            ' at Left 236, Top 95 gives offsets 6 and -5 and is accepted, while
                            ' Left 245 gives 15 and is not.
                            If triangle48_1.Top - ctrl.Top <= 10 And triangle48_1.Top - ctrl.Top >= -10 And triangle48_1.Left - (ctrl.Left + 30) <= 10 And triangle48_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any of the couleur values 1 to 4 is accepted on this edge, and
                                ' any other value rejects the drop. The scans on g keys accept
                                ' only 3 or 4, and those on h keys only 1 or 4.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read straight after chiffrage and kept in
                                    ' chiffre2d before any further chiffrage call in this handler.
                                    chiffre2d = chiffred
                                    ' The snap puts the piece exactly on the anchor's grid, so the
                                    ' exact-equality neighbour checks that follow can find pieces.
                                    ' The scan keeps going after a match, so a later qualifying
                                    ' anchor can move the piece again.
                                    triangle48_1.Top = ctrl.Top
                                    triangle48_1.Left = ctrl.Left + 30
                                    triangle48_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The drop is rejected: the piece returns to triangle48_2's
                                    ' place and the handler ends with no counter change and no
                                    ' form.
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next

            Next
        Next
        '####################################################en haut a droite



        If trg1 = 1 Then
            ' Once the piece is locked, phase 1 looks for a placed piece exactly 30 px to its
            ' right on the same Top. There is no socle1 bound and no tolerance here, so only
            ' pieces already snapped to the same grid qualify.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match must be exact: a piece locked at Left 230, Top 100
                                ' finds a neighbour at Left 260, Top 100, but not one at Left 261.
                                If triangle48_1.Left + 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then
                                    ' Only couleur 3 or 4 on this neighbour's g key is accepted.
                                    ' Otherwise the piece is unlocked and returned, even though
                                    ' the anchor scan had already snapped it.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g fills the second row of the form, paired with
                                        ' chiffre1d (7).
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        triangle48_1.Enabled = True

                                        ' This exit comes before the counter and the form, so the
                                        ' snap made in the anchor scan has no lasting effect.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If


        '######################################################################  en bas a gauche
        If trg1 = 1 Then
            ' Looks for a placed piece directly below: its Top must equal this piece's Top plus 53
            ' and its Left must be the same. A piece locked at Top 100, Left 230 looks for a
            ' neighbour at Top 153, Left 230.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle48_1.Top + 53 = ctrl3.Top And triangle48_1.Left = ctrl3.Left Then
                                    ' Only couleur 1 or 4 on the h key is accepted; a mismatch
                                    ' unlocks and returns the piece as in the check above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h fills the third row, paired with chiffre1b
                                        ' (4).
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        triangle48_1.Enabled = True

                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If
        '#######################################################################  catzhee
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle48_1 itself, which falls in this
                            ' odd-numbered range and is disabled after a snap, so it would always
                            ' match its own position.
                            If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                triangle48_1.Enabled = True
                                triangle48_1.Top = triangle48_2.Top
                                triangle48_1.Left = triangle48_2.Left
                                triangle48_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If

                Next

            Next
        Next
        '#################################################################################################tableau///////////////////////////////////////////////////

        If trg1 = 1 Then
            ' The exercise form is built only after all the checks passed. Row 1 always holds the
            ' anchor pair; rows 2 and 3 are filled only for neighbours found above.
            Dim res As New calculseul
            res.Show()
            ' operation chooses the exercise: 1 shows +, 2 shows -, 3 shows x and 4 shows :. Any
            ' other value leaves row 1's numbers and sign unset.
            If operation = 1 Then
                res.chiffre1.Text = chiffre2d
                res.chiffre2.Text = chiffre1g
                res.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger number goes first: chiffre2d 5 against chiffre1g 2 gives
                ' "5 - 2", while 1 against 2 gives "2 - 1". Equal values take the Else branch,
                ' which shows the same digits.
                If chiffre2d > chiffre1g Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with about equal chance, and 1 puts the neighbour's
                ' number first. Randomize reseeds from the system timer on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    res.chiffre1.Text = chiffre2d
                    res.chiffre2.Text = chiffre1g
                Else
                    res.chiffre1.Text = chiffre1g
                    res.chiffre2.Text = chiffre2d
                End If
                res.signe1.Text = ":"
            End If

            ' Row 2 pairs chiffre3g with chiffre1d under the same rules for each operation as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    res.chiffre3.Text = chiffre3g
                    res.chiffre4.Text = chiffre1d
                    res.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        res.chiffre3.Text = chiffre3g
                        res.chiffre4.Text = chiffre1d
                    Else
                        res.chiffre3.Text = chiffre1d
                        res.chiffre4.Text = chiffre3g
                    End If
                    res.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs chiffre4h with chiffre1b in the same way.
            If trh1 = 1 Then
                If operation = 1 Then
                    res.chiffre5.Text = chiffre4h
                    res.chiffre6.Text = chiffre1b
                    res.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                    Else
                        res.chiffre5.Text = chiffre1b
                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                    Else
                        res.chiffre5.Text = chiffre1b
                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                    Else
                        res.chiffre5.Text = chiffre1b
                        res.chiffre6.Text = chiffre4h
                    End If
                    res.signe3.Text = ":"
                End If

            End If
            ' A row without a matching neighbour shows "/" in both operands and in its result box,
            ' and that box is disabled.
            If trd1 = 0 Then
                res.chiffre3.Text = "/"
                res.chiffre4.Text = "/"
                res.resultat2.Text = "/"
                res.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                res.chiffre5.Text = "/"
                res.chiffre6.Text = "/"
                res.resultat3.Text = "/"
                res.resultat3.Enabled = False
            End If

            ' When neither extra neighbour matched, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                res.total.Text = "/"
                res.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each shown operand gets a label made of nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". Rows 2 and 3 get labels only when
            ' their neighbour matched.
            If chiffremultiple = 1 Then
                res.m1.Text = nombrechiffre & " x"
                res.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    res.m3.Text = nombrechiffre & " x"
                    res.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    res.m5.Text = nombrechiffre & " x"
                    res.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '######################################################################  juste gauche
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 tolerance is the same as in phase 1, but the expected
                                ' Left is ctrl.Left - 30. An anchor at Left 200 expects this piece
                                ' at 170; a drop at 163 gives -7 and snaps to 170.
                                If triangle48_1.Top - ctrl.Top <= 10 And triangle48_1.Top - ctrl.Top >= -10 And triangle48_1.Left - (ctrl.Left - 30) <= 10 And triangle48_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g key must give couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_1.Top = ctrl.Top
                                        triangle48_1.Left = ctrl.Left - 30
                                        triangle48_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            '########################################################################### en haut a gauche

            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_1.Left - 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            '#############################################################   EN BAS A GAUCHE

            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle48_1.Top + 53 = ctrl3.Top And triangle48_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            '#########################################################################   catzhee
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                    triangle48_1.Enabled = True
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left
                                    triangle48_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next

                Next
            Next
            '#################################################################################################tableau      /////////////////////////////////////////////

            If trg2 = 1 Then
                ' In the phase 2 form, row 1 pairs chiffre2g with chiffre1d (7), row 2 pairs
                ' chiffre3d with chiffre1g (2) and row 3 pairs chiffre4h with chiffre1b (4). Each
                ' row follows the phase 1 rules for each operation.
                Dim res As New calculseul
                res.Show()

                If operation = 1 Then
                    res.chiffre1.Text = chiffre2g
                    res.chiffre2.Text = chiffre1d
                    res.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        res.chiffre1.Text = chiffre2g
                        res.chiffre2.Text = chiffre1d
                    Else
                        res.chiffre1.Text = chiffre1d
                        res.chiffre2.Text = chiffre2g
                    End If
                    res.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        res.chiffre3.Text = chiffre3d
                        res.chiffre4.Text = chiffre1g
                        res.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                        res.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    res.chiffre3.Text = "/"
                    res.chiffre4.Text = "/"
                    res.resultat2.Text = "/"
                    res.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    res.chiffre5.Text = "/"
                    res.chiffre6.Text = "/"
                    res.resultat3.Text = "/"
                    res.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    res.total.Text = "/"
                    res.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    res.m1.Text = nombrechiffre & " x"
                    res.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        res.m3.Text = nombrechiffre & " x"
                        res.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        res.m5.Text = nombrechiffre & " x"
                        res.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        '################################################################################################### juste en haut
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 centres the vertical window on ctrl.Top - 53. An
                                ' anchor at Top 200 accepts drops from Top 137 to 157 whose Left
                                ' is within ±10 of the anchor's, and the piece then snaps to Top
                                ' 147.
                                If triangle48_1.Top - ctrl.Top + 53 <= 10 And triangle48_1.Top - ctrl.Top + 53 >= -10 And triangle48_1.Left - ctrl.Left <= 10 And triangle48_1.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 1 or 4 on the h key is accepted, the same as in
                                    ' the below-neighbour checks.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle48_1.Top = ctrl.Top - 53
                                        triangle48_1.Left = ctrl.Left
                                        triangle48_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_1.Top = triangle48_2.Top
                                        triangle48_1.Left = triangle48_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The left-side follow-up looks for a placed piece exactly 30 px to the left. Any
            ' couleur from 1 to 4 on its d key is accepted, the value is stored in chiffre3d and
            ' trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_1.Left - 30 = ctrl2.Left And triangle48_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' The right-side follow-up looks for a placed piece exactly 30 px to the right. Only
            ' couleur 3 or 4 on its g key is accepted; the value goes to chiffre3g, and this match
            ' also sets trd3, the same flag as the left side.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle48_1.Left + 30 = ctrl3.Left And triangle48_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle48_1.Top = triangle48_2.Top
                                            triangle48_1.Left = triangle48_2.Left
                                            triangle48_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' Overlap check as in the other phases, run before the phase 3 form is built.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle48_1.Top = ctrl4.Top And triangle48_1.Left = ctrl4.Left And ctrl4.Name <> "triangle48_1" Then
                                    triangle48_1.Enabled = True
                                    triangle48_1.Top = triangle48_2.Top
                                    triangle48_1.Left = triangle48_2.Left
                                    triangle48_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next

                Next
            Next

            '################################################################################################## tableau //////////////////////////////////////////////////////////////////////////////////////////////////////


            If trg3 = 1 Then
                ' In the phase 3 form, row 1 pairs chiffre2h with chiffre1b (4) and row 2 pairs
                ' chiffre3d with chiffre1g (2), using the same rules for each operation as above.
                Dim res As New calculseul
                res.Show()
                If operation = 1 Then
                    res.chiffre1.Text = chiffre2h
                    res.chiffre2.Text = chiffre1b
                    res.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        res.chiffre1.Text = chiffre2h
                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b
                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        res.chiffre1.Text = chiffre2h
                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b
                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        res.chiffre1.Text = chiffre2h
                        res.chiffre2.Text = chiffre1b
                    Else
                        res.chiffre1.Text = chiffre1b
                        res.chiffre2.Text = chiffre2h
                    End If
                    res.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        res.chiffre3.Text = chiffre3d
                        res.chiffre4.Text = chiffre1g
                        res.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            res.chiffre3.Text = chiffre3d
                            res.chiffre4.Text = chiffre1g
                        Else
                            res.chiffre3.Text = chiffre1g
                            res.chiffre4.Text = chiffre3d
                        End If
                        res.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        res.chiffre5.Text = chiffre4h
                        res.chiffre6.Text = chiffre1b
                        res.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            res.chiffre5.Text = chiffre4h
                            res.chiffre6.Text = chiffre1b
                        Else
                            res.chiffre5.Text = chiffre1b
                            res.chiffre6.Text = chiffre4h
                        End If
                        res.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    res.chiffre3.Text = "/"
                    res.chiffre4.Text = "/"
                    res.resultat2.Text = "/"
                    res.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    res.chiffre5.Text = "/"
                    res.chiffre6.Text = "/"
                    res.resultat3.Text = "/"
                    res.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    res.total.Text = "/"
                    res.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    res.m1.Text = nombrechiffre & " x"
                    res.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        res.m3.Text = nombrechiffre & " x"
                        res.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        res.m5.Text = nombrechiffre & " x"
                        res.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        '############## en haut a droite fin d'instruction

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped and no early exit happened, so the piece goes back to triangle48_2's
        ' position; its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_1.Top = triangle48_2.Top
            triangle48_1.Left = triangle48_2.Left
        End If
    End Sub
End Class
