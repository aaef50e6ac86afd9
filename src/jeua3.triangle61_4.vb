' Handles the release of the draggable triangle piece triangle61_4 on Panel1. A right release
' swaps it for triangle61_5; any other release tries to snap it against a piece that is already
' placed. Placed pieces are the controls with Enabled = False whose names have the form
' triangle<a>_<b>, found by scanning Panel1.Controls for every generated name. Three placements
' are tried in order (to the right of a placed piece, to its left, then below it), and each
' accepted placement checks the other two contacts against codes read through couleur_triangle.
' The numbers collected through chiffrage are paired with this piece's own numbers 6, 1 and 5 in a
' new calculseul window, and a successful drop increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All the drop logic runs in one pass. The three placement attempts exclude each other: the
    ''' second runs only when trg1 stayed 0, and the third only when trg1 and trg2 both did. So at
    ''' most one calculseul window opens per release. Every rejection leaves through Exit Sub before
    ''' the counter at the end is reached.
    ''' </summary>
    Private Sub triangle61_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_4.MouseUpEvent
        ' Right button hides this piece and shows triangle61_5 in its place. The placement check
        ' below does not run after a right release.
        If e.button = 2 Then
            triangle61_4.Visible = False
            triangle61_5.Visible = True
            triangle61_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button value still runs the placement
        ' code below with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False
        ' Every flag starts at 0 so that values from an earlier release cannot satisfy a test
        ' below. trg1 to trg3 record which placement was accepted, and the trd and trh flags
        ' record whether the second and third contacts found a neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers: 6 on the left side (g), 1 on the right side (d) and
        ' 5 on the side that meets a piece above (h). Each one becomes the partner of a
        ' neighbour's number in one row of the calculseul window.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 5

        ' First attempt: find a placed piece that this one can sit to the right of. Only the odd
        ' suffixes 1, 3 and 5 are generated, so only those pieces act as anchors. That makes 61 ×
        ' 3 = 183 names, and each name is compared against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 the name is triangle12_3. Mid from position 9 skips the
                ' 8-letter prefix and yields 12_3, so couleur1 becomes coul12_3d.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The Top test requires the dropped piece to be above socle1.Top minus the
                        ' height of triangle1_1. A piece still resting near socle1 therefore never
                        ' snaps, even next to a placed anchor.
                        If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle runs on couleur1 for every disabled anchor, before
                            ' the distance test. The value of couleur is only acted on when the
                            ' anchor turns out to be close.
                            couleur_triangle()
                            ' The tolerance is ±10 pixels on both axes around the slot 30 pixels
                            ' right of the anchor at the same Top. Example: an anchor at Left 200,
                            ' Top 100 and a drop at Left 236, Top 95 give 236 − 230 = 6 and −5,
                            ' both in range, so the piece snaps to Left 230, Top 100.
                            If (triangle61_4.Top - ctrl.Top <= 10) And (triangle61_4.Top - ctrl.Top >= -10) And (triangle61_4.Left - (ctrl.Left + 30) <= 10) And (triangle61_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only codes 3 and 4 accept a piece on this side. Any other code
                                ' on a close anchor rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage works from the name stored in chiffre. Its result
                                    ' is read back from chiffred and kept in chiffre2d for row one
                                    ' of the exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is what lets the later neighbour
                                    ' tests (Left ± 30, Top − 53) use exact equality.
                                    triangle61_4.Top = ctrl.Top
                                    triangle61_4.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it count as placed for every scan
                                    ' that tests Enabled = False. The scan does not stop after a
                                    ' match, so a later close anchor can still move the piece
                                    ' again.
                                    triangle61_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection returns the piece to the position of
                                    ' triangle61_1 and ends the handler. No window opens and the
                                    ' counter is not incremented.
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour: a placed piece whose Left is exactly 30 pixels further right, on the
        ' same Top. Because exact equality is used, only a piece sitting precisely in that slot is
        ' found.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left-side code (suffix g) is used because that
                                ' side touches this piece's right side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle61_4.Left + 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                    ' Codes 1 to 4 are all accepted on this side. A neighbour with
                                    ' any other code rejects the drop even though the anchor
                                    ' itself was accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's left-side number is kept in chiffre3g
                                        ' for row two of the exercise.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        ' Enabled has to be restored because the snap set it to
                                        ' False. Left False, the piece would be treated as placed
                                        ' at its home position by every scan that tests Enabled.
                                        triangle61_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Piece above: a placed piece exactly 53 pixels higher at the same Left, checked through
        ' its b code. Only codes 2 and 4 are accepted, and the matching number goes into chiffre4b
        ' for row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle61_4.Top - 53 = ctrl3.Top And triangle61_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: the drop is undone if a placed piece with an even suffix (2, 4 or 6) sits
        ' at exactly the same Top and Left. The guard runs even when no snap happened. It runs
        ' before the window is built, so an overlap produces neither a window nor a counter
        ' change.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The piece's own name has to be excluded because it is itself
                            ' triangle61_4, and once snapped it is disabled at exactly this
                            ' position.
                            If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                ' Enabled is set True both before and after the move, so the piece
                                ' ends up enabled at the position of triangle61_1.
                                triangle61_4.Enabled = True
                                triangle61_4.Top = triangle61_1.Top
                                triangle61_4.Left = triangle61_1.Left
                                triangle61_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Exercise window for a placement to the right of an anchor. Row one pairs the anchor's
        ' right-side number chiffre2d with this piece's left number 6.
        If trg1 = 1 Then
            ' A new calculseul instance is created for each successful drop, and it is shown
            ' before its fields are filled.
            Dim c1 As New calculseul
            c1.Show()
            ' operation selects the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Addition keeps a fixed order of the two numbers.
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction writes the larger number first. Example: chiffre2d = 3 gives
                ' chiffre1 = 6 and chiffre2 = 3. Equal values take the Else branch, which gives
                ' the same display.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(Rnd() * 2 + 1) yields 1 or 2, which decides which number is written first.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also writes the larger number first. Example: chiffre2d = 2 gives
                ' chiffre1 = 6 and chiffre2 = 2.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"
            End If

            ' Row two is filled only when a right neighbour was found. It pairs that neighbour's
            ' left number chiffre3g with this piece's right number 1, with the same sign and
            ' ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the number of the piece above (chiffre4b) with this piece's top
            ' number 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4b
                    c1.chiffre6.Text = chiffre1h
                    c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = ":"
                End If
            End If

            ' A row without a matching contact shows "/" in both numbers and in its result box,
            ' and that box is disabled so it cannot receive an answer.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If
            ' total is disabled only when row one is the only row. With two or three rows it stays
            ' usable.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels get nombrechiffre followed by " x". m1 and
            ' m2 belong to row one, which always exists here; m3/m4 and m5/m6 are set only for
            ' rows that exist.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when no anchor accepted the piece on its right: the piece
        ' may sit 30 pixels left of a placed piece. That piece's left-side code g is used, and
        ' codes 1 to 4 are accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: with an anchor at Left 200 the slot is Left 170, so
                                ' drops from Left 160 to 180 with Top within ±10 of the anchor
                                ' snap there.
                                If (triangle61_4.Top - ctrl.Top <= 10) And (triangle61_4.Top - ctrl.Top >= -10) And (triangle61_4.Left - (ctrl.Left - 30) <= 10) And (triangle61_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_4.Top = ctrl.Top
                                        triangle61_4.Left = ctrl.Left - 30
                                        triangle61_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt and is not reset at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the new position: exact slot 30 pixels further left, same Top. Its
            ' right-side code d must be 3 or 4, and its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle61_4.Left - 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Piece above: the same exact 53-pixel test and codes 2 or 4 as in the first attempt,
            ' now recorded in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle61_4.Top - 53 = ctrl3.Top And triangle61_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as after the first attempt, repeated because this attempt may
            ' have moved the piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                    triangle61_4.Enabled = True
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    triangle61_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor's left number chiffre2g with this piece's right number 1.
            ' Row two pairs the left neighbour's chiffre3d with 6, and row three pairs the piece
            ' above with 5, as in the first attempt.
            If trg2 = 1 Then
                Dim c2 As New calculseul
                c2.Show()
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction or division: chiffre2g = 8 sets chiffre1 to 8 and
                    ' chiffre2 to 1.
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4b
                        c2.chiffre6.Text = chiffre1h
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a contact are blanked and their boxes disabled, exactly as in the
                ' first window.
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If
                ' The m labels follow the same rule as in the first window: always row one, and
                ' rows two and three only when trd2 or trh2 is set.
                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third attempt, reached only after both side placements failed: the piece may sit 53
        ' pixels below a placed piece, within ±10 pixels on each axis. That piece's b code must be
        ' 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 gives the slot Top 153,
                                ' Left 200. A drop at Top 160, Left 195 gives 160 − 100 − 53 = 7
                                ' and −5, so it snaps.
                                If (triangle61_4.Top - ctrl.Top - 53 <= 10) And (triangle61_4.Top - ctrl.Top - 53 >= -10) And (triangle61_4.Left - ctrl.Left <= 10) And (triangle61_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle61_4.Top = ctrl.Top + 53
                                        triangle61_4.Left = ctrl.Left
                                        triangle61_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the lower position: the same exact 30-pixel test as in the second
            ' attempt. Its code d must be 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle61_4.Left - 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour of the lower position: exact 30-pixel test, and any code from 1 to 4
            ' is accepted. Here trh3 and chiffre4g hold a side neighbour, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle61_4.Left + 30 = ctrl3.Left And triangle61_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard again, run after the lower placement and its side checks.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                    triangle61_4.Enabled = True
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    triangle61_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the upper piece's chiffre2b with this piece's top number 5. Row two
            ' pairs the left neighbour's chiffre3d with 6, and row three pairs the right
            ' neighbour's chiffre4g with 1.
            If trg3 = 1 Then
                Dim c3 As New calculseul
                c3.Show()
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2b
                    c3.chiffre2.Text = chiffre1h
                    c3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4g
                        c3.chiffre6.Text = chiffre1d
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example for subtraction or division: chiffre4g = 4 sets chiffre5 to 4
                        ' and chiffre6 to 1.
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a contact are blanked the same way as in the other two windows.
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If
                ' The m labels are set for row one, and for rows two and three only when trd3 or
                ' trh3 is set.
                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Nothing was accepted, so the piece goes back to the position of triangle61_1. This
        ' happens when the drop was out of range of every anchor or too close to socle1; every
        ' explicit rejection has already exited.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_4.Top = triangle61_1.Top
            triangle61_4.Left = triangle61_1.Left
        End If
        ' Each successful drop adds one to compteurtriangle and shows it in compteur. Rejected
        ' drops left earlier through Exit Sub and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
