' Handles the release of the draggable piece triangle56_2: it tries to snap the piece beside an
' already placed piece in Panel1, checks its other two neighbours and any overlap, and on success
' opens a calculseul form with up to three operations. Three placements are tried in order, and a
' later one runs only if the earlier ones did not snap: to the right of a placed piece, to its
' left, then below it. Each placement has its own trg/trd/trh flag triple. Every neighbour test
' first writes couleur1, calls couleur_triangle and then reads couleur; on acceptance it writes
' chiffre, calls chiffrage and reads chiffred, chiffreg or chiffreb, so these shared fields carry
' data between the calls. A rejected test moves the piece back to triangle56_1's position and
' leaves before the form opens or compteurtriangle grows.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle56_2; the result is only side effects on the piece,
    ''' the shared fields, a new form and the counter.
    ''' </summary>
    Private Sub triangle56_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_2.MouseUpEvent
        If e.button = 2 Then
            ' A right release swaps this piece for triangle56_3 and brings it on top. The placement
            ' checks below do not run on triangle56_2.
            triangle56_2.Visible = 0
            triangle56_3.Visible = 1
            triangle56_3.BringToFront()
            Exit Sub
        End If
        ' Any release other than button 2 reaches the placement checks; only button 1 also clears
        ' _mouseDown, so another button's release still snaps the piece but leaves that flag as it
        ' was.
        If e.button = 1 Then
            _mouseDown = 0
        End If
        ' These flags are fields that outlive the call, so all nine are cleared first. The digit
        ' names the attempt (right of, left of, below a placed piece); trg records the snap
        ' itself, while trd and trh record the neighbours that later fill the form's second and
        ' third rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own operands for its g, d and h sides; each is paired with the facing side
        ' of a neighbour, for example chiffre1g with a placed piece's d value when this piece sits
        ' to its right.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1h = 3
        ' Attempt 1 looks for a placed piece to snap beside. Names triangleN_M are built for N
        ' from 1 to 61 and odd M (1, 3, 5), and each name is matched against every control in
        ' Panel1, so names with no control are simply never found.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls are treated as placed pieces, matching how this
                        ' handler disables triangle56_2 once it snaps. The piece must also sit at
                        ' least one piece height above socle1: with socle1.Top at 500 and
                        ' triangle1_1.Height at 50, a Top of 449 passes and 450 does not.
                        If ctrl.Enabled = 0 And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the 8 letters of "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d"; the length 12 takes the
                            ' rest of the name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle is called right after couleur1 is set, and couleur
                            ' is read on the next lines, so the assignment must stay before the
                            ' call.
                            couleur_triangle()
                            ' The drop must land within 10 pixels, both ways, of the spot 30
                            ' pixels right of the placed piece at the same Top. Example: a placed
                            ' piece at Left 100, Top 200 gives the target 130, 200; a drop at 137,
                            ' 195 differs by 7 and -5 and snaps, while a drop at 141 misses by 11.
                            If triangle56_2.Top - ctrl.Top <= 10 And triangle56_2.Top - ctrl.Top >= -10 And (triangle56_2.Left - (ctrl.Left + 30) <= 10 And triangle56_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Facing-side check: the placed piece's d value must be 2 or 4;
                                ' any other value rejects the drop at once rather than trying the
                                ' next candidate.
                                If couleur = 2 Or couleur = 4 Then
                                    ' As with the colour, chiffre must be set before chiffrage
                                    ' runs, and chiffred is read right after; chiffre2d keeps that
                                    ' operand for the form's first row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping replaces the approximate drop position with the
                                    ' exact offset, so the later neighbour tests can compare
                                    ' coordinates with plain equality.
                                    triangle56_2.Top = ctrl.Top
                                    triangle56_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is why the
                                    ' overlap guard below must skip it by name. The loops do not
                                    ' stop at the first snap, so a later candidate that also lies
                                    ' within tolerance of the new position moves the piece again.
                                    triangle56_2.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle56_1's Top
                                    ' and Left; Enabled needs no reset here because the piece was
                                    ' not yet disabled, and the early exit skips the form and the
                                    ' counter.
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour of attempt 1: a placed piece whose Left is exactly 30 more than this
        ' piece's and whose Top is equal, tested on its g value.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality only matches pieces already on the grid: with
                                ' this piece snapped at 130, 200, only a placed piece at exactly
                                ' 160, 200 counts.
                                If triangle56_2.Left + 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                    ' A g value of 3 or 4 is accepted; chiffre3g then pairs with
                                    ' the piece's own d operand in the second row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the first rejection, the piece was already
                                        ' disabled by the snap, so it is re-enabled as it goes
                                        ' back, undoing that Enabled = 0.
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        triangle56_2.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour of attempt 1: a placed piece exactly 53 pixels above at the same Left,
        ' tested on its b value; this is the same vertical offset attempt 3 uses when it snaps a
        ' piece below another.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: with this piece at Top 200, Left 130, only a placed
                                ' piece at Top 147, Left 130 matches.
                                If triangle56_2.Top - 53 = ctrl3.Top And triangle56_2.Left = ctrl3.Left Then
                                    ' Any b value from 1 to 4 is accepted; only a value outside
                                    ' that range rejects the drop. chiffre4b pairs with the
                                    ' piece's h operand in the third row.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        triangle56_2.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: disabled controls with an even suffix (2, 4, 6) at exactly the same Top
        ' and Left reject the drop; triangle56_2 is itself such a name, so the name test keeps it
        ' from matching itself. This runs even when attempt 1 did not snap, so an exact overlap at
        ' the raw drop position ends the handler before attempts 2 and 3.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' Enabled is set to 1 both before and after the move; the net effect
                            ' is a re-enabled piece back at triangle56_1's position.
                            If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                triangle56_2.Enabled = 1
                                triangle56_2.Top = triangle56_1.Top
                                triangle56_2.Left = triangle56_1.Left
                                triangle56_2.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Attempt 1 succeeded: a new calculseul form is created for this drop and shown before its
        ' labels are filled; Show does not block, so the rest of the handler runs straight after.
        If trg1 = 1 Then
            Dim calcul3 As New calculseul
            calcul3.Show()
            ' operation picks the sign for every row: 1 "+", 2 "-", 3 "x", 4 ":". With any other
            ' value no operands or signs are written for the rows.
            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2d
                calcul3.chiffre2.Text = chiffre1g
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first, so the difference is never negative:
                ' chiffre2d 7 against chiffre1g 2 shows "7 - 2", and 1 against 2 shows "2 - 1".
                ' Equal values take the Else branch, which gives the same text either way.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds; Rnd 0.73 gives Int(2.46) = 2 and puts the piece's own
                ' operand first. Randomize reseeds from the system timer each time.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so chiffre2d 8 and
                ' chiffre1g 2 show "8 : 2".
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found; its operands
            ' are chiffre3g and the piece's d value.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre3.Text = chiffre3g
                    calcul3.chiffre4.Text = chiffre1d
                    calcul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's b value with the piece's h value and is
            ' filled only when trh1 is set.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre5.Text = chiffre4b
                    calcul3.chiffre6.Text = chiffre1h
                    calcul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour leaves its row as "/" placeholders and disables the matching
            ' result box, so that box takes no input.
            If trd1 = 0 Then
                calcul3.chiffre3.Text = "/"
                calcul3.chiffre4.Text = "/"
                calcul3.resultat2.Text = "/"
                calcul3.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                calcul3.chiffre5.Text = "/"
                calcul3.chiffre6.Text = "/"
                calcul3.resultat3.Text = "/"
                calcul3.resultat3.Enabled = 0
            End If
            ' The total box is disabled only when both extra rows are missing, that is when the
            ' form holds a single operation.
            If trd1 = 0 And trh1 = 0 Then
                calcul3.total.Text = "/"
                calcul3.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each filled operand gets a prefix label: with
            ' nombrechiffre 10, m1 and m2 show "10 x". m3 to m6 are set only for rows whose
            ' neighbour exists.
            If chiffremultiple = 1 Then
                calcul3.m1.Text = nombrechiffre & " x"
                calcul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul3.m3.Text = nombrechiffre & " x"
                    calcul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul3.m5.Text = nombrechiffre & " x"
                    calcul3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only if attempt 1 did not snap: the piece is now tried on the left side
        ' of a placed piece, using that piece's g value.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target is 30 pixels left of the placed piece at the same
                                ' Top, again within 10 pixels each way: a placed piece at 100, 200
                                ' gives 70, 200, and a drop at 62, 208 differs by -8 and 8 and
                                ' snaps.
                                If triangle56_2.Top - ctrl.Top <= 10 And triangle56_2.Top - ctrl.Top >= -10 And (triangle56_2.Left - (ctrl.Left - 30) <= 10 And triangle56_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_2.Top = ctrl.Top
                                        triangle56_2.Left = ctrl.Left - 30
                                        triangle56_2.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour of attempt 2: a placed piece exactly 30 pixels further left, tested
            ' on its d value (2 or 4 accepted); chiffre3d pairs with the piece's g operand.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' With this piece snapped at 70, 200, only a placed piece at
                                    ' exactly 40, 200 matches.
                                    If triangle56_2.Left - 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece was disabled by the snap, so a rejection
                                            ' re-enables it as well as sending it back.
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour of attempt 2 is the same upper check as in attempt 1, filling
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle56_2.Top - 53 = ctrl3.Top And triangle56_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in attempt 1, run after attempt 2 whether or not it snapped.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                    triangle56_2.Enabled = 1
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    triangle56_2.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                ' The form for attempt 2 pairs the left-hand placed piece's g value with the
                ' piece's own d operand in the first row: chiffre2g 9 and chiffre1d 4 under
                ' operation 2 give "9 - 4".
                Dim calcul2 As New calculseul
                calcul2.Show()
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row pairs the far-left neighbour's d value (chiffre3d) with the
                ' piece's g operand.
                If trd2 = 1 Then
                    If operation = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row is built as in attempt 1, from chiffre4b and chiffre1h.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Placeholder and disabling rules match attempt 1, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = 0
                End If
                ' Multiplier labels follow the same pattern as in attempt 1.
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
        ' Attempt 3 runs only when neither side attempt snapped: the piece is tried directly below
        ' a placed piece, using that piece's b value.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The piece must sit about 53 pixels below the placed piece at the
                                ' same Left, within 10 each way: a placed piece at Top 100, Left
                                ' 50 gives the target 153, 50, and a drop at Top 158, Left 46
                                ' gives 158 - 100 - 53 = 5 and -4, so it snaps.
                                If triangle56_2.Top - ctrl.Top - 53 <= 10 And triangle56_2.Top - ctrl.Top - 53 >= -10 And (triangle56_2.Left - ctrl.Left <= 10 And triangle56_2.Left - ctrl.Left >= -10) Then
                                    ' Any b value from 1 to 4 is accepted, as in the
                                    ' upper-neighbour checks; the operand is kept as chiffre2b.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle56_2.Top = ctrl.Top + 53
                                        triangle56_2.Left = ctrl.Left
                                        triangle56_2.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour of attempt 3: a placed piece exactly 30 pixels left at the same
            ' Top, tested on its d value; chiffre3d pairs with the piece's g operand.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle56_2.Left - 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour of attempt 3 is on the right, exactly 30 pixels away, tested on its
            ' g value; chiffre4g pairs with the piece's d operand.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle56_2.Left + 30 = ctrl3.Left And triangle56_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, run after attempt 3 whether or not it snapped.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                    triangle56_2.Enabled = 1
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    triangle56_2.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' In attempt 3's form the first row pairs the placed piece's b value with the
                ' piece's h operand, the two sides where the pieces touch.
                Dim calcul1 As New calculseul
                calcul1.Show()
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2b
                    calcul1.chiffre2.Text = chiffre1h
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul1.chiffre1.Text = chiffre2b
                        calcul1.chiffre2.Text = chiffre1h
                    Else
                        calcul1.chiffre1.Text = chiffre1h
                        calcul1.chiffre2.Text = chiffre2b
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2b
                        calcul1.chiffre2.Text = chiffre1h
                    Else
                        calcul1.chiffre1.Text = chiffre1h
                        calcul1.chiffre2.Text = chiffre2b
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul1.chiffre1.Text = chiffre2b
                        calcul1.chiffre2.Text = chiffre1h
                    Else
                        calcul1.chiffre1.Text = chiffre1h
                        calcul1.chiffre2.Text = chiffre2b
                    End If
                    calcul1.signe1.Text = ":"
                End If
                ' The second row uses chiffre3d from the left neighbour against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the right neighbour's chiffre4g against chiffre1d, unlike
                ' attempts 1 and 2, whose third row comes from the piece above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4g
                        calcul1.chiffre6.Text = chiffre1d
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If
                ' Placeholder and disabling rules as before, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = 0
                End If
                ' Multiplier labels follow the same pattern.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the piece goes back to triangle56_1's position; it was never
        ' disabled on this path, so Enabled stays as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_2.Top = triangle56_1.Top
            triangle56_2.Left = triangle56_1.Left
        End If
        ' Each successful drop adds one to compteurtriangle and shows it in compteur; paths that
        ' exited early never reach this, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
