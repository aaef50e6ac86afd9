' Handles the mouse release on the draggable triangle piece triangle49_6 and decides whether it
' snaps onto the board in Panel1. It tries three placements in a fixed order: beside an already
' placed odd-numbered piece, then on its other side, then below it. A placement is kept only if
' the colour values read through couleur_triangle are accepted at every touching side. A kept
' placement opens a calculseul window holding one arithmetic pair for each touching side and adds
' one to the placement counter. A rejected drop sends the piece back to triangle49_1's position.
' The tr* flags, couleur1/couleur and chiffre/chiffre* fields carry the state between the scans
' and the window-filling code.
Option Strict Off
Option Explicit On
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A right release only swaps pieces; a left release also clears _mouseDown; any other button
    ''' skips both and goes straight to the placement checks. The handler keeps no result of its
    ''' own: its effects are the piece's position and Enabled state, a new calculseul window, and
    ''' the compteur label.
    ''' </summary>
    Private Sub triangle49_6_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_6.MouseUpEvent

        ' Right-click swaps this piece for triangle49_1. The placement checks below do not run on a
        ' right-button release.
        If eventArgs.button = 2 Then
            triangle49_6.Visible = False
            triangle49_1.Visible = True
            ' BringToFront keeps the newly shown piece drawn above any control overlapping it in
            ' the panel, so it can be clicked and dragged.
            triangle49_1.BringToFront()
            Exit Sub
        End If

        If eventArgs.button = 1 Then
            ' Only the left button clears _mouseDown; the code below still runs for a release of
            ' any button other than the right one.
            _mouseDown = False
        End If

        ' The nine tr* flags record which placement snapped (trg*) and which neighbour rows were
        ' accepted (trd*, trh*); they are reset on every release so values left by an earlier drop
        ' cannot enable a branch or fill a row by mistake.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own numbers for its three sides; each is paired with the matching neighbour
        ' number in the calculation rows further down, for example chiffre1g with chiffre2d in the
        ' first row of branch one.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 1

        '''si en haut

        For a = 1 To 61 Step 1
            ' Only odd suffixes 1, 3 and 5 are scanned, so this piece (suffix 6) never matches
            ' itself here; the 61 × 3 candidate names each cost a full pass over Panel1.Controls.
            For b = 1 To 5 Step 2
                ' Builds a candidate name such as "triangle12_3" for a = 12, b = 3; the inner loop
                ' finds the panel control with that exact Name.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the test for a piece already on the board, the same
                        ' mark this handler sets on a snap; the Top test only accepts drops above
                        ' socle1's top minus one piece height.
                        If ctrl.Enabled = False And triangle49_6.Top < (socle1.Top - triangle1_1.Height) Then

                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' the suffix: "triangle12_3" gives couleur1 = "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called with couleur1 set, and the couleur value
                            ' it leaves is what the next tests read, so couleur1 must be assigned
                            ' first.
                            couleur_triangle()
                            ' Accepts a drop within ten pixels on each axis of the spot 30 pixels
                            ' right of the candidate at the same height. Example: candidate at
                            ' Left 100, Top 200, piece dropped at Left 135, Top 195 gives
                            ' differences 5 and −5, so it snaps to Left 130, Top 200.
                            If ((triangle49_6.Top - ctrl.Top) <= 10) And ((triangle49_6.Top - ctrl.Top) >= -10) And ((triangle49_6.Left - (ctrl.Left + 30)) <= 10) And ((triangle49_6.Left - (ctrl.Left + 30)) >= -10) Then
                                ' The "d" side of the candidate accepts couleur 1 to 4; any other
                                ' value rejects the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set to the same key as couleur1 so chiffrage
                                    ' reads that side's number; the result is taken from chiffred
                                    ' right after.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offsets lets the neighbour scans below
                                    ' use exact equality instead of a tolerance window.
                                    triangle49_6.Top = ctrl.Top
                                    triangle49_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for the Enabled =
                                    ' False tests, and stops it being dragged further while it
                                    ' sits on the board.
                                    triangle49_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected drop returns the piece to triangle49_1's position
                                    ' and ends the handler: no window opens and the counter does
                                    ' not change.
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        'si en bas droite
        If trg1 = 1 Then
            ' The right-neighbour scan runs only after a snap, because it compares against the
            ' snapped coordinates.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The right neighbour touches this piece with its "g" side, so
                                ' that colour key is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Exact match only: the neighbour must sit exactly 30 pixels to
                                ' the right at the same Top, which holds for pieces snapped on the
                                ' same grid.
                                If triangle49_6.Left + 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                    ' The "g" side accepts only couleur 1 or 4; an existing right
                                    ' neighbour of any other value rejects the whole placement
                                    ' even though the piece already snapped.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the right neighbour's number for the
                                        ' second calculation row; trd1 turns that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rolling back after a snap also re-enables the piece,
                                        ' undoing the Enabled = False set when it snapped, so it
                                        ' can be dragged again.
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        triangle49_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        '### si en haut droite
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                ' 53 pixels is the vertical step between rows: a piece directly
                                ' above sits at this piece's Top − 53 with the same Left.
                                If triangle49_6.Top - 53 = ctrl3.Top And triangle49_6.Left = ctrl3.Left Then
                                    ' The upper neighbour's "b" side accepts only couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b keeps the upper neighbour's number for the
                                        ' third row; trh1 turns that row on.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        triangle49_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Even suffixes 2, 4 and 6 are scanned here to find another placed piece lying at this
        ' piece's exact spot; this runs whether or not a snap happened.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name check keeps the piece from colliding with itself, since
                            ' triangle49_6 is one of the even-suffix names scanned.
                            If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                ' An occupied spot rolls the drop back and exits before any
                                ' calculation window or counter update, so this check must stay
                                ' ahead of that code.
                                triangle49_6.Enabled = True
                                triangle49_6.Top = triangle49_1.Top
                                triangle49_6.Left = triangle49_1.Left
                                triangle49_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        '#### affichage calculs si trg1=1
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for every accepted placement; earlier
            ' windows are left open.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation picks the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division;
            ' for any other value no operands or sign are written to the first row.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first: chiffre2d = 5 against chiffre1g = 2
                ' shows "5 - 2"; when neither is larger, chiffre1g is shown first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer so the operand order differs between drops.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2 with about
                ' equal chance; for example Rnd = 0.7 gives 2.4 and mul = 2, which shows chiffre1g
                ' first.
                mul = (Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, putting the larger
                ' number before the ":".
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's chiffre3g with this piece's chiffre1d and
            ' is filled only when that neighbour was accepted.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's chiffre4b with this piece's chiffre1h,
            ' filled only when trh1 is set.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour fills its row with "/" and disables its result field, so only
            ' rows with a real pair can be answered.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total field is disabled only when both extra rows are missing, leaving just the
            ' first pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by " x" in its
            ' m labels; rows left as "/" get no prefix.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '''si dessous
        If trg1 = 0 Then
            ' Second placement, tried only when the first did not snap: the piece goes 30 pixels
            ' to the left of a placed odd piece, touching that piece's "g" side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ten-pixel window, centred on the candidate's Left − 30: a
                                ' candidate at Left 100 accepts drops with Left from 60 to 80.
                                If triangle49_6.Top - ctrl.Top <= 10 And triangle49_6.Top - ctrl.Top >= -10 And (triangle49_6.Left - (ctrl.Left - 30)) <= 10 And (triangle49_6.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' As with the "g" side in the first branch, only couleur 1 or
                                    ' 4 is accepted here.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_6.Top = ctrl.Top
                                        triangle49_6.Left = ctrl.Left - 30
                                        triangle49_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch's snap; it is not
                                        ' reset at the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            'si en bas droite
            If trg2 = 1 Then
                ' Looks for a piece whose right edge meets this one, exactly 30 pixels to its
                ' left.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' The left neighbour touches with its "d" side, which accepts
                                    ' couleur 1 to 4 like the first branch's snap test.
                                    If triangle49_6.Left - 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            '### si en haut droite
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    ' Same upper-neighbour test as the first branch: exactly 53
                                    ' pixels higher, same Left, accepting couleur 3 or 4 on its
                                    ' "b" side.
                                    If triangle49_6.Top - 53 = ctrl3.Top And triangle49_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The same occupancy check as in the first branch, run before this branch opens its
            ' window.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                    triangle49_6.Enabled = True
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            '#### affichage calculs si trg2=1
            If trg2 = 1 Then
                ' Filled like the first window, but the first row pairs chiffre2g with this
                ' piece's chiffre1d, and the second row pairs chiffre3d with chiffre1g.
                Dim calcul2 As New calculseul
                calcul2.Show()

                ' The ordering rules per operation match the first window: fixed for addition,
                ' larger first for subtraction and division, random for multiplication.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' The second row uses the left neighbour's chiffre3d against this piece's
                        ' chiffre1g.
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' The third row again pairs chiffre4b with chiffre1h, exactly as in the first
                ' window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' The same "/" placeholders and disabled fields apply to rows whose neighbour was
                ' not accepted in this branch.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '##################### trouver droitavec triangle gauche
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement snapped: the piece goes
            ' directly below a placed odd piece, touching that piece's "b" side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate: a candidate
                                ' at Top 200, Left 100 accepts a piece at Top 260, Left 95, since
                                ' 260 − 200 − 53 = 7 and 95 − 100 = −5.
                                If (triangle49_6.Top - ctrl.Top - 53) <= 10 And (triangle49_6.Top - ctrl.Top - 53) >= -10 And (triangle49_6.Left - ctrl.Left) <= 10 And (triangle49_6.Left - ctrl.Left) >= -10 Then
                                    ' Only couleur 3 or 4 on the "b" side is accepted; any other
                                    ' value rejects the drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly one row step below the
                                        ' candidate at the same Left.
                                        triangle49_6.Top = ctrl.Top + 53
                                        triangle49_6.Left = ctrl.Left
                                        triangle49_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' Below-snap neighbour checks: first a piece exactly 30 pixels to the left touching
            ' with its "d" side, accepting couleur 1 to 4.
            If trg3 = 1 Then
                'si en bas droite
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle49_6.Left - 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            '### si en bas gauche
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' Then a piece exactly 30 pixels to the right touching with
                                    ' its "g" side, accepting couleur 1 or 4; its number goes to
                                    ' chiffre4g.
                                    If triangle49_6.Left + 30 = ctrl3.Left And triangle49_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Occupancy check for the below placement, with the same rollback as the other
            ' branches.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                    triangle49_6.Enabled = True
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            '#### affichage calculs si trg3=1
            If trg3 = 1 Then
                ' The first row of this window pairs the upper piece's chiffre2b with this piece's
                ' chiffre1h.
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' The second row pairs the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' The third row here pairs the right neighbour's chiffre4g with chiffre1d, not
                ' chiffre4b as in the other branches.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Missing neighbours get "/" rows and disabled result fields, and the total is
                ' disabled when both are missing.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier prefix is written only to the rows in use, as in the other
                ' windows.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '######### sion remet image de depart
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No branch snapped, so the piece returns to triangle49_1's position; its Enabled
            ' state is not changed here.
            triangle49_6.Top = triangle49_1.Top
            triangle49_6.Left = triangle49_1.Left
        End If

        ' Any accepted placement adds one to compteurtriangle and shows the new count in the
        ' compteur label; rejected drops have already left through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
