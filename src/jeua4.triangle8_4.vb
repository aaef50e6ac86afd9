' Handles the mouse release of the draggable piece triangle8_4 on Panel1. A right click swaps it
' for triangle8_5; any other button tries to snap it against a piece already placed (Enabled =
' False) in one of three positions, tried in order: 30 px to the right of that piece, 30 px to its
' left, or 53 px below it. Each attempt checks the couleur value for the touching side, reads the
' neighbour's number through chiffrage, looks for up to two more neighbours and rejects any spot
' already held by an even-numbered piece. A successful snap opens a new calculseul form pairing
' the neighbours' numbers with this piece's own chiffre1g, chiffre1d and chiffre1h under the sign
' chosen by operation, then bumps the compteur counter. Shared fields carry data: couleur1 and
' chiffre are set before couleur_triangle and chiffrage run, and couleur and chiffred, chiffreg or
' chiffreb are read right after.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse release over triangle8_4. Every decision below uses the piece's current
    ''' Top and Left and the Enabled state of the other pieces in Panel1. This handler itself marks
    ''' a snapped piece by setting Enabled to False.
    ''' </summary>
    Private Sub triangle8_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_4.MouseUpEvent

        ' Button 2 swaps the piece for triangle8_5 and snaps nothing. BringToFront keeps the shown
        ' piece above the others in the panel's z-order, and Exit Sub skips all the placement
        ' logic.
        If e.button = 2 Then
            triangle8_4.Visible = False
            triangle8_5.Visible = True
            triangle8_5.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown, but the snapping below still runs for any button other
        ' than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags start at zero on each release. trg1, trg2 and trg3 record which of the
        ' three attach positions succeeded; the trd and trh flags record whether the second and
        ' third rows found a neighbour. The form filling and the counter update read these flags
        ' later.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers of this piece on its g, d and h sides, and each result row
        ' pairs one of them with a neighbour's number. For example, attaching to the right of a
        ' piece pairs that piece's d number with chiffre1g = 2.
        chiffre1g = 2
        chiffre1d = 1
        chiffre1h = 7

        ' Scans the odd-numbered names from triangle1_1 to triangle61_5 (b = 1, 3, 5), so
        ' triangle8_4 itself is never a candidate here. Each name is matched by a full pass over
        ' Panel1.Controls, so a name with no control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) pieces count, and only while triangle8_4 sits
                        ' higher than socle1.Top minus one piece height. A piece dropped lower
                        ' finds no candidate and is sent back to triangle8_1's position by the
                        ' final check.
                        If (ctrl.Enabled = False) And (triangle8_4.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives the key "coul12_3d". The length of 12 just covers
                            ' whatever suffix remains.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 must be assigned before this call, because the test below
                            ' reads couleur afterwards. The call runs for every placed candidate,
                            ' even one too far away to match.
                            couleur_triangle()
                            ' Snap window of ±10 px around the spot 30 px right of the candidate.
                            ' With the candidate at Left 100, Top 200 and the piece at Left 135,
                            ' Top 195, the differences are 5 and -5, so the piece snaps to Left
                            ' 130, Top 200.
                            If (triangle8_4.Top - ctrl.Top <= 10) And (triangle8_4.Top - ctrl.Top >= -10) And (triangle8_4.Left - (ctrl.Left + 30) <= 10) And (triangle8_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 3 or 4 allows this right-hand attachment; any other
                                ' value rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre holds the same key as couleur1. chiffred, read next,
                                    ' is kept as the neighbour's number for the first result row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Top and Left come from the candidate, not the drop point.
                                    ' This puts the piece exactly on the spot that the following
                                    ' exact-equality scans expect.
                                    triangle8_4.Top = ctrl.Top
                                    triangle8_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so later drops of other
                                    ' pieces can snap against it. The scan keeps running, and any
                                    ' later candidate is compared against this snapped position.
                                    triangle8_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the piece goes back to triangle8_1's position
                                    ' and the handler ends. No form opens and the counter stays
                                    ' unchanged.
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second row for the right-hand attachment: looks for a placed piece exactly 30 px further
        ' right at the same Top. Exact equality works because the piece now sits on a snapped
        ' position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle8_4.Left + 30 = ctrl2.Left) And (triangle8_4.Top = ctrl2.Top) Then
                                    ' This "g" key accepts couleur 2 or 4. Any other value undoes
                                    ' the snap and re-enables the piece, so it no longer counts as
                                    ' placed.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        triangle8_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third row: a placed piece exactly 53 px above at the same Left, checked through its "b"
        ' key with couleur 1 or 4. Its number goes to chiffre4b and pairs with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' The same 53 px vertical step is used later by the below
                                ' attachment.
                                If (triangle8_4.Top - 53 = ctrl3.Top) And (triangle8_4.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        triangle8_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard that runs after the first attempt whether or not it snapped. It scans the
        ' even-numbered names (i = 2, 4, 6), the group triangle8_4 belongs to.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since
                            ' triangle8_4 is disabled after a snap and falls in this even-numbered
                            ' scan. Any other placed piece at exactly the same Top and Left sends
                            ' this one back and re-enables it.
                            If triangle8_4.Top = ctrl4.Top And triangle8_4.Left = ctrl4.Left And ctrl4.Name <> "triangle8_4" Then
                                triangle8_4.Enabled = True
                                triangle8_4.Top = triangle8_1.Top
                                triangle8_4.Left = triangle8_1.Left
                                triangle8_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each successful right-hand attachment creates and shows a fresh calculseul form. Nothing
        ' here keeps a reference to it after the handler ends.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the sign and the order. Value 1 always puts the neighbour's number
            ' first, 2 and 4 put the larger number first, and 3 picks the order at random; any
            ' other value leaves the first row untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first: chiffre2d 3 with chiffre1g 2 gives
                ' 3 - 2, while 1 with 2 gives 2 - 1. Equal numbers fall to the Else branch, which
                ' yields the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) maps Rnd's range [0,
                ' 1) onto [1, 3) and truncates it to 1 or 2, so each order is about equally
                ' likely; Rnd = 0.7 gives Int(2.4) = 2, putting chiffre1g first.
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
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Second row follows the same operation rules, pairing the neighbour's chiffre3g with
            ' this piece's chiffre1d.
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

            ' Third row pairs chiffre4b from the piece above with chiffre1h under the same rules.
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

            ' Rows with no neighbour show "/" in every box and get a disabled result field. Only
            ' rows that found a neighbour keep an enabled result field.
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
            ' The total field is disabled only when both extra rows are missing, leaving the first
            ' row on its own.
            If (trd1 = 0) And (trh1 = 0) Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' With chiffremultiple equal to 1, every row in use gets nombrechiffre followed by "
            ' x" in both of its m labels; nombrechiffre 3 gives "3 x". m1 and m2 are always
            ' filled, and the labels of rows shown as "/" stay untouched.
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

        ' The left-hand attachment is tried only when the right-hand one did not snap. It mirrors
        ' the first attempt, aiming 30 px left of the candidate and checking the candidate's "g"
        ' key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (triangle8_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' ±10 px window around the spot 30 px to the left. A candidate at
                                ' Left 100 gives a target of Left 70, so a piece at Left 62
                                ' (difference -8) snaps while one at Left 58 (difference -12) does
                                ' not.
                                If (triangle8_4.Top - ctrl.Top <= 10) And (triangle8_4.Top - ctrl.Top >= -10) And (triangle8_4.Left - (ctrl.Left - 30) <= 10) And (triangle8_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' couleur 2 or 4 admits this side, and the neighbour's number
                                    ' goes to chiffre2g.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_4.Top = ctrl.Top
                                        triangle8_4.Left = ctrl.Left - 30
                                        triangle8_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on a left-hand snap and is never
                                        ' reset in this handler.
                                        gauche = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second row for the left-hand attachment: a placed piece exactly 30 px further left,
            ' checked through its "d" key with couleur 3 or 4. Its number goes to chiffre3d and
            ' pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle8_4.Left - 30 = ctrl2.Left) And (triangle8_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third row uses the same test as in the right-hand attempt: a piece 53 px above,
            ' checked via its "b" key, with its number stored in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle8_4.Top - 53 = ctrl3.Top) And (triangle8_4.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard repeated for the left-hand attempt, with the same self-exclusion by
            ' name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle8_4.Top = ctrl4.Top) And (triangle8_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle8_4") Then
                                    triangle8_4.Enabled = True
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    triangle8_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form rows for the left-hand attachment pair chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h, under the same operation rules as the
            ' right-hand form.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul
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

                ' Second row appears only if a neighbour was found 30 px further left.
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

                ' Third row appears only if a neighbour was found 53 px above.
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

                ' Missing rows are blanked with "/" exactly as in the right-hand form.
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
                If (trd2 = 0) And (trh2 = 0) Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' Same multiplier labelling, limited to the rows in use.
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

        ' The below attachment is tried only when neither side attachment snapped. It aims 53 px
        ' under the candidate and checks the candidate's "b" key.
        If (trg1 = 0) And (trg2 = 0) Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (triangle8_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The -53 term aligns the test with the spot below. A candidate at
                                ' Top 100 gives a target of Top 153, so a piece at Top 160 passes
                                ' (160 - 100 - 53 = 7).
                                If (triangle8_4.Top - ctrl.Top - 53 <= 10) And (triangle8_4.Top - ctrl.Top - 53 >= -10) And ((triangle8_4.Left - ctrl.Left) <= 10) And (triangle8_4.Left - ctrl.Left >= -10) Then
                                    ' couleur 1 or 4 admits this position, and the neighbour's
                                    ' number goes to chiffre2b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps to the exact spot 53 px below at the candidate's
                                        ' Left, which the following exact-equality scans rely on.
                                        triangle8_4.Top = ctrl.Top + 53
                                        triangle8_4.Left = ctrl.Left
                                        triangle8_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_4.Top = triangle8_1.Top
                                        triangle8_4.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second row below: a placed piece exactly 30 px to the left, checked via its "d" key
            ' with couleur 3 or 4, stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle8_4.Left - 30 = ctrl2.Left) And (triangle8_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Third row below: a placed piece exactly 30 px to the right, checked via its "g" key
            ' with couleur 2 or 4, stored in chiffre4g. Unlike the side attempts, no piece above
            ' is checked here.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle8_4.Left + 30 = ctrl3.Left) And (triangle8_4.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle8_4.Top = triangle8_1.Top
                                            triangle8_4.Left = triangle8_1.Left
                                            triangle8_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the below attempt, again skipping the piece's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle8_4.Top = ctrl4.Top) And (triangle8_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle8_4") Then
                                    triangle8_4.Enabled = True
                                    triangle8_4.Top = triangle8_1.Top
                                    triangle8_4.Left = triangle8_1.Left
                                    triangle8_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form rows for the below attachment pair chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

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

                ' Second row below pairs chiffre3d with chiffre1g under the usual operation rules.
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

                ' Third row below pairs chiffre4g with chiffre1d under the usual operation rules.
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

                ' Blanking of missing rows follows the same rules as the other two forms.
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
                If (trd3 = 0) And (trh3 = 0) Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                ' Same multiplier labelling as the other forms, limited to the rows in use.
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

        ' No attempt snapped, for instance because the drop missed every window or was below the
        ' socle1 limit. The piece returns to triangle8_1's position.
        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
            triangle8_4.Top = triangle8_1.Top
            triangle8_4.Left = triangle8_1.Left
        End If

        ' The counter grows by one per successful snap. Every rejected drop already left through
        ' Exit Sub, so it is never counted.
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
