' Handles the release of the piece triangle1_1 on Panel1. A right click swaps it for triangle1_2.
' Any other button tries to snap it against pieces already placed, and when it fits it opens a
' calculseul form with sums built from the numbers on the touching edges. Three placement attempts
' run in turn, each only when the earlier ones found no anchor: an anchor 30 pixels to the left
' (trg1), 30 pixels to the right (trg2), or about 53 pixels below (trg3). Each attempt finds
' pieces by name in Panel1.Controls, checks further contacts at exact offsets, and rejects a bad
' drop by sending the piece back to triangle1_2's position. couleur_triangle and chiffrage share
' form-level state with it: set couleur1 or chiffre first, then read couleur or
' chiffred/chiffreg/chiffreh after the call.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' e.button follows the classic mouse-button codes of the ActiveX control's event, where 1 is
    ''' the left button and 2 the right.
    ''' </summary>
    Private Sub triangle1_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_1.MouseUpEvent


        ' The right button hides this piece and shows triangle1_2 in front. The snap logic below
        ' does not run for this event.
        If e.button = 2 Then
            triangle1_1.Visible = False
            triangle1_2.Visible = True
            triangle1_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown, but every button other than 2 goes on into the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine contact flags are cleared on each release so nothing from an earlier drop
        ' carries into this one. trgN marks the anchor found by attempt N; trdN and trhN mark the
        ' extra contacts found after that anchor.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed numbers belong to triangle1_1 itself, and each is paired with a neighbour's
        ' number in the form. chiffre1g goes with a neighbour's "d" value, chiffre1d with a "g"
        ' value, and chiffre1b with an "h" value.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1b = 3

        ' Attempt 1. The candidates are only the names with an even second number (triangle1_2
        ' through triangle61_6), which gives 183 names; each name is matched by scanning every
        ' control on Panel1.
        For a = 1 To 61


            For b = 2 To 6 Step 2


                ' For example a = 12 and b = 4 build the name "triangle12_4".
                triangle = "triangle" & a & "_" & b


                ' Each name is found by a full pass over Panel1.Controls; a name with no control
                ' on the panel simply never matches.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. The Top test also requires the
                        ' candidate's top to be more than one piece height above socle1.Top. Only
                        ' the first-contact searches use this height limit; the follow-up contact
                        ' checks do not.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the number part, so "triangle12_4" becomes "coul12_4d". The final
                            ' letter picks which edge of the neighbour is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must be set
                            ' before couleur_triangle runs and couleur must not be read before it.
                            Call couleur_triangle()
                            ' The drop is accepted when both Top and Left are within 10 pixels of
                            ' the slot at (ctrl.Top, ctrl.Left + 30). Example: a neighbour at Top
                            ' 100, Left 200 and a drop at Top 106, Left 224 give differences 6 and
                            ' -6, so the piece snaps to Top 100, Left 230.
                            If triangle1_1.Top - ctrl.Top <= 10 And triangle1_1.Top - ctrl.Top >= -10 And _
                               triangle1_1.Left - (ctrl.Left + 30) <= 10 And triangle1_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a "d" edge couleur 3 or 4 is accepted. In this handler 4 is
                                ' accepted on every edge letter, 2 goes with "g" and 1 with "h".
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The key is passed through chiffre, and after a "d" key the
                                    ' result is read from chiffred; every chiffrage call in this
                                    ' handler follows this set-then-read order.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Copying the neighbour's exact coordinates matters because
                                    ' the follow-up contact checks use exact equality, not a
                                    ' tolerance window.
                                    triangle1_1.Top = ctrl.Top
                                    triangle1_1.Left = ctrl.Left + 30
                                    ' Disabled is the placed state tested on every candidate here.
                                    ' This is why the overlap check below must skip triangle1_1's
                                    ' own name.
                                    triangle1_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A close drop against an edge with the wrong couleur ends the
                                    ' whole handler: the piece goes back to triangle1_2's position
                                    ' and no other attempt is tried. The search does not stop
                                    ' after a snap, so later candidates are still compared with
                                    ' the new position.
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If


                    End If
                Next


            Next
        Next
        ' This block and the next run only after attempt 1 has snapped the piece, so triangle1_1
        ' now sits on exact coordinates.
        If trg1 = 1 Then


            ' Looks for a second placed piece exactly 30 pixels further right at the same Top; for
            ' example, a snap at Left 230 checks Left 260.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This neighbour's "g" number is paired with chiffre1d in the
                                ' form's second row.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle1_1.Left + 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                    ' A wrong couleur here undoes the snap completely: the
                                    ' position returns to triangle1_2's and Enabled is restored,
                                    ' because attempt 1 had already disabled the piece. trg1 stays
                                    ' 1, but Exit Sub means no form opens and the counter does not
                                    ' change.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        triangle1_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next



            Next


        End If

        ' Third contact: a placed piece exactly 53 pixels lower with the same Left, read through
        ' its "h" edge and paired with chiffre1b; for example, Top 100 checks Top 153.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Exact offsets only, so a placed piece that is off by even one
                                ' pixel is not counted as a contact.
                                If triangle1_1.Top + 53 = ctrl3.Top And triangle1_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side contact, a mismatch undoes the snap and
                                        ' exits before any form or counter update.
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        triangle1_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next


            Next

        End If


        ' Overlap guard: odd-numbered names (1, 3, 5) are checked for a disabled piece at exactly
        ' triangle1_1's coordinates. It runs whether or not attempt 1 snapped, and it runs before
        ' the form is built.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle1_1 is itself in this odd-numbered set and may already be
                            ' disabled by the snap, so its own name is excluded or it would always
                            ' collide with itself.
                            If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle1_1" Then
                                triangle1_1.Enabled = True
                                triangle1_1.Top = triangle1_2.Top
                                triangle1_1.Left = triangle1_2.Left
                                triangle1_1.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' One calculseul form is created per successful placement. Row one (chiffre1, signe1,
        ' chiffre2) always holds the anchor pair; rows two and three hold the optional contacts.
        If trg1 = 1 Then
            Dim calculseul1 As calculseul = New calculseul()
            ' Show is non-modal, so the handler fills the form's fields after it appears and then
            ' finishes without waiting for an answer.
            calculseul1.Show()

            ' operation chooses the sign for every row: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            ' Any other value leaves the row's fields untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g

                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the operand that compares greater is written first; with
                ' chiffre2d at 4 and chiffre1g at 5 the row reads 5 - 4.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2. This picks the operand order at random for "x".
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

            ' Row two is filled only when the 30-pixel side contact was found; it pairs chiffre3g
            ' with chiffre1d under the same ordering rules as row one.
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
                    ' The random order is drawn separately for each row, so two "x" rows can come
                    ' out in different orders.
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


            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row with no contact gets "/" in every field and its result box is disabled, so
            ' only rows backed by a real neighbour can be answered.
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
            ' total is disabled only when both optional rows are empty; with at least one extra
            ' contact it stays available.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the m labels of each used operand show nombrechiffre
            ' followed by " x". m1 and m2 are always set, and the others only for rows that have a
            ' contact.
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


        ' Attempt 2 runs only when attempt 1 found no anchor. It looks for a placed piece with
        ' triangle1_1 sitting 30 pixels to its left, read through the neighbour's "g" edge.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The window is centred on (ctrl.Top, ctrl.Left - 30). Example: a
                                ' neighbour at Top 100, Left 200 and a drop at Top 95, Left 178
                                ' give differences -5 and 8, so the piece snaps to Top 100, Left
                                ' 170.
                                If triangle1_1.Top - ctrl.Top <= 10 And triangle1_1.Top - ctrl.Top >= -10 And triangle1_1.Left - (ctrl.Left - 30) <= 10 And triangle1_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is the anchor number for row one and is paired
                                        ' with chiffre1d. gauche is set here but not read anywhere
                                        ' in this handler.
                                        chiffre2g = chiffreg
                                        triangle1_1.Top = ctrl.Top
                                        triangle1_1.Left = ctrl.Left - 30
                                        triangle1_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' This rejection, like the one in attempt 1, restores only
                                        ' the position and exits.
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next


                Next
            Next
            ' Second contact for attempt 2: a placed piece exactly 30 pixels further left, read
            ' through its "d" edge (couleur 3 or 4). For example, a snap at Left 170 checks Left
            ' 140.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle1_1.Left - 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next



                Next


            End If
            ' Third contact: the same check 53 pixels lower as in attempt 1, storing chiffre4h and
            ' setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle1_1.Top + 53 = ctrl3.Top And triangle1_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next


                Next

            End If

            ' Same overlap guard as in attempt 1; it comes before the form so an overlapping drop
            ' is cancelled without opening one.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle1_1" Then

                                    triangle1_1.Enabled = True
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    triangle1_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form for attempt 2 mirrors attempt 1 with the sides swapped. Row one is
            ' chiffre2g with chiffre1d, row two is chiffre3d with chiffre1g, and row three is
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculseul2 As calculseul = New calculseul()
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
                    ' Random operand order for "x", drawn the same way as in attempt 1.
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

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' The larger-first rule for "-" and ":" applies to every row
                        ' independently.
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a contact are filled with "/" and disabled, exactly as in attempt
                ' 1's form.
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

                ' The m labels follow the same rule as attempt 1, tied to trd2 and trh2.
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


        ' Attempt 3 runs only when neither side anchor was found. It looks for a placed piece
        ' about 53 pixels below triangle1_1, read through the neighbour's "h" edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The expression triangle1_1.Top - ctrl.Top + 53 is near zero when
                                ' the drop Top is within 10 of ctrl.Top - 53. Example: a neighbour
                                ' at Top 200, Left 90 and a drop at Top 150, Left 95 give 3 and 5,
                                ' so the piece snaps to Top 147, Left 90.
                                If triangle1_1.Top - ctrl.Top + 53 <= 10 And triangle1_1.Top - ctrl.Top + 53 >= -10 And triangle1_1.Left - ctrl.Left <= 10 And triangle1_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h is paired with chiffre1b in row one, the same
                                        ' own-edge number the other attempts use in row three.
                                        chiffre2h = chiffreh
                                        triangle1_1.Top = ctrl.Top - 53
                                        triangle1_1.Left = ctrl.Left
                                        triangle1_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If


                        End If
                    Next


                Next
            Next
            ' After a bottom anchor, the side contacts are checked at exactly 30 pixels to the
            ' left ("d", couleur 3 or 4) and to the right ("g", couleur 2 or 4).
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' Left-hand contact at the same Top; for example, a snap at
                                    ' Left 90 checks Left 60.
                                    If triangle1_1.Left - 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next




                Next
            End If
            ' Right-hand contact at exactly 30 pixels further right. A hit stores chiffre3g and
            ' sets trd3, the same flag used by the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle1_1.Left + 30 = ctrl3.Left And triangle1_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next


                Next
            End If

            ' Same overlap guard before the form, undoing the snap if another odd-numbered placed
            ' piece sits on the exact spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle1_1" Then

                                    triangle1_1.Enabled = True
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    triangle1_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form for attempt 3 uses chiffre2h with chiffre1b in row one, and chiffre3d with
            ' chiffre1g in row two when trd3 is set.
            If trg3 = 1 Then
                Dim calculseul3 As calculseul = New calculseul()
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for "x", as in the other forms.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        ' Row three uses chiffre4h and chiffre1b under trh3, with the same operand
                        ' rules as the earlier forms.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a contact are filled with "/" and disabled, and total is disabled
                ' when both are empty, as before.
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


        ' When no attempt found an anchor, the piece returns to triangle1_2's position. Rejected
        ' drops have already exited, so this covers drops that were not close to any candidate.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_1.Top = triangle1_2.Top
            triangle1_1.Left = triangle1_2.Left
        End If

        ' Each attempt runs only when the earlier ones failed, so at most one of these flags is 1.
        ' A placement therefore raises compteurtriangle by exactly 1, and compteur shows the
        ' running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
