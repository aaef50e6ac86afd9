' Handles the mouse release on the draggable piece triangle57_3. A right click swaps its
' visibility with triangle57_4; any other release tries to snap the piece next to a piece that is
' already locked in Panel1. There are three snap attempts, tried in order: 30 to the right of an
' anchor, then 30 to the left, then 53 above it. Each attempt sets couleur1 or chiffre and then
' calls couleur_triangle or chiffrage, reading their results from the shared fields couleur and
' chiffred/chiffreg/chiffreh, so each field must be assigned right before its call. A colour
' mismatch, or landing exactly on a locked odd-numbered piece, sends the piece back to
' triangle57_2's position and ends the handler. A successful snap opens a calculseul window with
' one arithmetic row per matching edge and bumps the placed-piece counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flow control rests on the tr* flags: trg1/trg2/trg3 record which of the three snap attempts
    ''' locked the piece. trd* and trh* record whether a second side neighbour or a lower neighbour
    ''' also matched. Only those flags decide which calculseul rows get operands.
    ''' </summary>
    Private Sub triangle57_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_3.MouseUpEvent
        ' A right click swaps this piece for triangle57_4, and the handler leaves, so the snap tests
        ' below do not run on the now hidden triangle57_3.
        If e.button = 2 Then
            triangle57_3.Visible = False
            triangle57_4.Visible = True
            triangle57_4.BringToFront()
            Exit Sub

        End If

        ' Only button 1 clears _mouseDown. A release with any other button except 2 still runs
        ' every snap test below, but leaves _mouseDown untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' One form variable per snap attempt. At most one of them is instantiated per release,
        ' because each later attempt runs only when the earlier ones left their trg flag at 0.
        Dim cal As calculseul
        Dim cal2 As calculseul
        Dim cal3 As calculseul

        ' Only the flags are reset on each release. The chiffre2d/chiffre3g/chiffre4h style digit
        ' fields keep values from earlier drops, so a row must never be filled unless its flag was
        ' set during this call.
        trg1 = 0
        trd1 = 0
        trh1 = 0



        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own three edge values, reassigned on every release. Each calculseul row
        ' pairs one of these constants with the digit read from a neighbour: 3 for chiffre1g, 1
        ' for chiffre1d and 6 for chiffre1b.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1b = 6


        ' First attempt (piece to the right of an anchor). The loops build the 183 names
        ' triangle1_2 through triangle61_6, using only the indices 2, 4 and 6. Each name is
        ' compared against every control in Panel1, so the cost grows with 183 times the control
        ' count.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, which is how this code marks a
                        ' locked piece (see the snap below). The Top test also excludes any
                        ' control whose Top is not above socle1.Top minus triangle1_1's height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid takes up to 12 characters from position 9, just past the
                            ' 8-letter "triangle". For example, "triangle12_4" gives "12_4", so
                            ' couleur1 becomes "coul12_4d". couleur_triangle is called after that
                            ' assignment, and couleur is read only after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel capture box around the spot 30 to the right of
                            ' the anchor. Example: anchor at Top 100, Left 100 and piece at Top
                            ' 105, Left 138 gives 105-100=5 and 138-130=8, both inside the box, so
                            ' the piece qualifies.
                            If triangle57_3.Top - ctrl.Top <= 10 And triangle57_3.Top - ctrl.Top >= -10 And triangle57_3.Left - (ctrl.Left + 30) <= 10 And triangle57_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 or 4 on the anchor's "d" side accept this
                                ' piece. Any other code inside the capture box rejects the drop at
                                ' once, even if a later anchor in the sweep would have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must hold the same "coul…d" key before chiffrage
                                    ' runs; the neighbour digit is then copied out of chiffred
                                    ' into chiffre2d.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour and overlap checks use plain equality instead of a
                                    ' tolerance. Example: anchor Left 100 puts the piece at Left
                                    ' 130.
                                    triangle57_3.Top = ctrl.Top
                                    triangle57_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as locked, the same state every
                                    ' scan in this handler uses to recognise placed pieces.
                                    triangle57_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejected drops go back to triangle57_2's coordinates and
                                    ' return before any calculseul window opens or the counter
                                    ' changes.
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour check, run only after a successful right-of-anchor snap. It looks for a
        ' locked even-numbered piece exactly 30 further right on the same row and reads that
        ' piece's "g" colour code.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality, not a tolerance, because the piece was just
                                ' snapped. Example: piece at Left 130, Top 100 needs a control at
                                ' exactly Left 160, Top 100.
                                If triangle57_3.Left + 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                    ' Codes 1 through 4 are all accepted on this side. The "g"
                                    ' digit is stored in chiffre3g for row 2 of the calculation
                                    ' window.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else
                                        ' On a mismatch the piece also gets Enabled back, undoing
                                        ' the lock applied during the snap, so it can be dragged
                                        ' again.
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        triangle57_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check: a locked even-numbered piece exactly 53 below at the same Left. Its "h"
        ' colour code must be 3 or 4, and its digit goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece snapped to Top 100 needs a control at exactly
                                ' Top 153 in the same column.
                                If triangle57_3.Top + 53 = ctrl3.Top And triangle57_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1


                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        triangle57_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the odd-numbered names triangleN_1, triangleN_3 and triangleN_5. A
        ' locked odd piece sitting at exactly the same Top and Left forces the drop back.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name exclusion is required because triangle57_3 is itself
                            ' odd-numbered and was just disabled by the snap. Without it, the
                            ' piece would always collide with itself and be rejected.
                            If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                triangle57_3.Enabled = True
                                triangle57_3.Top = triangle57_2.Top
                                triangle57_3.Left = triangle57_2.Left
                                triangle57_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The calculation window opens only after every neighbour check has passed without an Exit
        ' Sub.
        If trg1 = 1 Then
            cal = New calculseul
            cal.Show()

            ' operation selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other value leaves row 1
            ' without operands or sign.
            If operation = 1 Then
                ' Row 1 pairs the anchor's "d" digit chiffre2d with the piece's own chiffre1g
                ' value 3.
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first so the expected result is not
                ' negative. Example: chiffre2d 5 gives "5 - 3", chiffre2d 2 gives "3 - 2". On a
                ' tie the Else branch puts the piece's own value first.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Because Rnd returns a value in [0,1),
                ' Int(2*Rnd()+1) is either 1 or 2, which picks the operand order. Example: Rnd 0.7
                ' gives 2.4, which truncates to 2, so the piece's value comes first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' the piece's chiffre1d value 1, using the same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If

                    cal.signe2.Text = ":"
                End If


            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with the piece's chiffre1b value 6,
            ' again with larger-first ordering for "-" and ":" and random order for "x".
            If trh1 = 1 Then
                If operation = 1 Then
                    cal.chiffre5.Text = chiffre4h
                    cal.chiffre6.Text = chiffre1b
                    cal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b

                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = ":"
                End If


            End If

            ' A row without a matching neighbour is shown as "/" and its result box is disabled,
            ' so only rows that correspond to touching edges can be answered.
            If trd1 = 0 Then
                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent. With at least one
            ' extra row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand label gets the prefix nombrechiffre &
            ' " x". For example, nombrechiffre 10 gives "10 x". m1 and m2 are always set, while m3
            ' to m6 are set only for rows whose flag is 1.
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " x"
                cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " x"
                    cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " x"
                    cal.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, tried only when the right-of-anchor scan locked nothing. It mirrors the
        ' first attempt with the piece placed 30 to the left of an anchor.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' This attempt reads the anchor's "g" side, where any code from 1
                                ' to 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 100 targets Left 70, and a piece at Left
                                ' 75 gives 75-70=5, which is inside the ±10 box.
                                If triangle57_3.Top - ctrl.Top <= 10 And triangle57_3.Top - ctrl.Top >= -10 And triangle57_3.Left - (ctrl.Left - 30) <= 10 And triangle57_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_3.Top = ctrl.Top
                                        triangle57_3.Left = ctrl.Left - 30
                                        triangle57_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt and is not
                                        ' cleared anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour is now searched 30 further left. Its "d" code must be 2 or 4, and
            ' its digit is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: piece snapped at Left 70 needs a control at exactly
                                    ' Left 40 on the same Top.
                                    If triangle57_3.Left - 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check is the same as in the first attempt: exactly 53 below, "h"
            ' code 3 or 4, digit stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle57_3.Top + 53 = ctrl3.Top And triangle57_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1


                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as the first attempt, with the same self-exclusion reason.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                    triangle57_3.Enabled = True
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    triangle57_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The cal2 rows pair the anchor digit chiffre2g with chiffre1d (1), chiffre3d with
            ' chiffre1g (3), and chiffre4h with chiffre1b (6). These are the mirror of the cal
            ' pairings because the sides are reversed.
            If trg2 = 1 Then
                cal2 = New calculseul
                cal2.Show()

                If operation = 1 Then
                    cal2.chiffre1.Text = chiffre2g
                    cal2.chiffre2.Text = chiffre1d
                    cal2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first ordering for subtraction. Example: chiffre2g 4 against
                    ' chiffre1d 1 gives "4 - 1".
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = ":"

                End If
                ' Row 2 of cal2 uses the left-side neighbour's digit and is filled only when trd2
                ' was set.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cal2.chiffre3.Text = chiffre3d
                        cal2.chiffre4.Text = chiffre1g
                        cal2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = ":"
                    End If
                End If



                ' Row 3 of cal2 uses the lower neighbour's digit and is filled only when trh2 was
                ' set.
                If trh2 = 1 Then
                    If operation = 1 Then
                        cal2.chiffre5.Text = chiffre4h
                        cal2.chiffre6.Text = chiffre1b
                        cal2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b
                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal2.chiffre5.Text = chiffre4h
                            cal2.chiffre6.Text = chiffre1b

                        Else
                            cal2.chiffre5.Text = chiffre1b
                            cal2.chiffre6.Text = chiffre4h
                        End If
                        cal2.signe3.Text = ":"
                    End If


                End If

                ' Blanking and disabling of the rows without neighbours follows the same rules as
                ' in the first attempt.
                If trd2 = 0 Then
                    cal2.chiffre3.Text = "/"
                    cal2.chiffre4.Text = "/"
                    cal2.resultat2.Text = "/"
                    cal2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    cal2.chiffre5.Text = "/"
                    cal2.chiffre6.Text = "/"
                    cal2.resultat3.Text = "/"
                    cal2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cal2.total.Text = "/"
                    cal2.total.Enabled = False
                End If

                ' The label prefixes are applied only to the rows that are active for this
                ' attempt.
                If chiffremultiple = 1 Then
                    cal2.m1.Text = nombrechiffre & " x"
                    cal2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cal2.m3.Text = nombrechiffre & " x"
                        cal2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal2.m5.Text = nombrechiffre & " x"
                        cal2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If
        ' Third attempt, run only when neither horizontal attempt locked the piece. Here the piece
        ' is placed 53 above an anchor, and the anchor's "h" code must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is whether Top - ctrl.Top + 53 falls within ±10.
                                ' Example: anchor Top 200 targets Top 147, and a piece at Top 150
                                ' gives 150-200+53=3, so it qualifies when its Left is also within
                                ' 10 of the anchor's Left.
                                If triangle57_3.Top - ctrl.Top + 53 <= 10 And triangle57_3.Top - ctrl.Top + 53 >= -10 And triangle57_3.Left - ctrl.Left <= 10 And triangle57_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is snapped to sit exactly 53 above the anchor,
                                        ' sharing its Left.
                                        triangle57_3.Top = ctrl.Top - 53
                                        triangle57_3.Left = ctrl.Left
                                        triangle57_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle57_3.Top = triangle57_2.Top
                                        triangle57_3.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbour 30 to the left: its "d" code must be 2 or 4, its digit goes into
            ' chiffre3d, and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_3.Left - 30 = ctrl2.Left And triangle57_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Side neighbour 30 to the right with a "g" code from 1 to 4. A match here also sets
            ' trd3, so row 2 of cal3 is filled when either side neighbour matched.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_3.Left + 30 = ctrl3.Left And triangle57_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1


                                        Else
                                            triangle57_3.Top = triangle57_2.Top
                                            triangle57_3.Left = triangle57_2.Left
                                            triangle57_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap guard as the other attempts, with the same self-exclusion reason.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_3.Top = ctrl4.Top And triangle57_3.Left = ctrl4.Left And ctrl4.Name <> "triangle57_3" Then
                                    triangle57_3.Enabled = True
                                    triangle57_3.Top = triangle57_2.Top
                                    triangle57_3.Left = triangle57_2.Left
                                    triangle57_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 of cal3 pairs the anchor's "h" digit chiffre2h with the piece's chiffre1b
            ' value 6.
            If trg3 = 1 Then
                cal3 = New calculseul
                cal3.Show()

                If operation = 1 Then
                    cal3.chiffre1.Text = chiffre2h
                    cal3.chiffre2.Text = chiffre1b
                    cal3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first ordering for subtraction. Example: chiffre2h 9 against 6 gives
                    ' "9 - 6", and chiffre2h 2 gives "6 - 2".
                    If chiffre2h > chiffre1b Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cal3.chiffre1.Text = chiffre2h
                        cal3.chiffre2.Text = chiffre1b
                    Else
                        cal3.chiffre1.Text = chiffre1b
                        cal3.chiffre2.Text = chiffre2h
                    End If
                    cal3.signe1.Text = ":"

                End If


                ' Row 2 of cal3 pairs chiffre3d with chiffre1g (3) whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cal3.chiffre3.Text = chiffre3d
                        cal3.chiffre4.Text = chiffre1g
                        cal3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = ":"

                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        cal3.chiffre5.Text = chiffre4h
                        cal3.chiffre6.Text = chiffre1b
                        cal3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b
                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal3.chiffre5.Text = chiffre4h
                            cal3.chiffre6.Text = chiffre1b

                        Else
                            cal3.chiffre5.Text = chiffre1b
                            cal3.chiffre6.Text = chiffre4h
                        End If
                        cal3.signe3.Text = ":"
                    End If


                End If

                ' As in the other windows, each row whose flag is 0 shows "/" and has its result
                ' box disabled.
                If trd3 = 0 Then
                    cal3.chiffre3.Text = "/"
                    cal3.chiffre4.Text = "/"
                    cal3.resultat2.Text = "/"
                    cal3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    cal3.chiffre5.Text = "/"
                    cal3.chiffre6.Text = "/"
                    cal3.resultat3.Text = "/"
                    cal3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cal3.total.Text = "/"
                    cal3.total.Enabled = False
                End If

                ' The label prefixes are set only for the rows of cal3 whose flags are 1.
                If chiffremultiple = 1 Then
                    cal3.m1.Text = nombrechiffre & " x"
                    cal3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cal3.m3.Text = nombrechiffre & " x"
                        cal3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal3.m5.Text = nombrechiffre & " x"
                        cal3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' Exactly one of trg1, trg2 or trg3 can be 1, so the counter grows by one per successful
        ' drop, however many neighbours matched. Every rejection path exits earlier and never
        ' reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was within range, the piece was never snapped or disabled during this
        ' release. It simply returns to triangle57_2's coordinates.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_3.Top = triangle57_2.Top
            triangle57_3.Left = triangle57_2.Left
        End If

    End Sub

End Class
