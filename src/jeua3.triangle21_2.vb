' Handles the mouse release on the draggable piece triangle21_2 inside Panel1. A right click swaps
' it for triangle21_3; any other release tries to snap it beside or under a triangle already
' placed, which the code recognises by Enabled = False. Three attempts run in order: the piece to
' the right of a neighbour, to its left, then below it, each only if the earlier ones did not
' snap. Each contact is checked against edge colours through couleur_triangle and edge numbers
' through chiffrage, which exchange data with this handler through shared fields such as couleur1,
' couleur, chiffre, chiffred, chiffreg and chiffreb. A successful snap opens a calculseul form
' with one to three arithmetic exercises chosen by operation and raises compteurtriangle. Any
' rejection sends the piece back to triangle21_1's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is compared with the classic VB button codes, where 1 is the left button
    ''' (vbLeftButton) and 2 is the right button (vbRightButton).
    ''' </summary>
    Private Sub triangle21_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_2.MouseUpEvent
        ' A right click hides this piece, shows triangle21_3 in front and leaves at once. There is
        ' no snapping, counting or exercise, and triangle21_2 keeps its current position while
        ' hidden.
        If e.button = 2 Then
            triangle21_2.Visible = False
            triangle21_3.Visible = True
            triangle21_3.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag tracked by _mouseDown. Other non-right buttons fall through
        ' to the placement logic without touching that flag.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' trgN marks that attempt N snapped the piece to its first neighbour, and trdN and trhN
        ' mark the two extra neighbours found after that snap. All nine must be cleared on every
        ' release, because the later sections read them to decide whether to go on, which
        ' exercises to fill and whether to count the placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's three edges. The g edge (2) pairs with a
        ' neighbour's d edge, the d edge (7) with a neighbour's g edge, and the h edge (5) with a
        ' neighbour's b edge.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 5
        ' Attempt 1 builds every name from triangle1_1 to triangle61_5 with an odd suffix only
        ' (_1, _3, _5), 183 names in all. Each name costs a full pass over Panel1.Controls to find
        ' the control that carries it.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) triangles are candidates, and only while the
                        ' piece's top is more than triangle1_1.Height above socle1's top. A piece
                        ' dropped lower finds no candidate in any attempt and is sent back at the
                        ' end.
                        If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so the
                            ' name triangle21_3 gives coul21_3d. The length 12 only has to cover
                            ' the longest suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test below relies on this call to turn the name in
                            ' couleur1 into the shared couleur value.
                            couleur_triangle()
                            ' This is the snap window: the piece's top must be within 10 pixels of
                            ' the candidate's top, and its left within 10 pixels of the
                            ' candidate's left + 30. For example, a candidate at Left 200, Top 100
                            ' accepts drops with Left 220 to 240 and Top 90 to 110.
                            If triangle21_2.Top - ctrl.Top <= 10 And triangle21_2.Top - ctrl.Top >= -10 And triangle21_2.Left - (ctrl.Left + 30) <= 10 And triangle21_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 1 and 4 on the neighbour's d edge are accepted. Any
                                ' other colour on a candidate inside the window rejects the drop
                                ' outright, even if another candidate would have fit.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage works on the name placed in chiffre, and the
                                    ' result is read back from chiffred for a d edge, chiffreg for
                                    ' a g edge and chiffreb for a b edge.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly onto the offset, because the
                                    ' neighbour tests that follow compare positions with = and
                                    ' have no tolerance. Disabling the piece gives it the same
                                    ' mark this code uses to recognise placed triangles.
                                    triangle21_2.Top = ctrl.Top
                                    triangle21_2.Left = ctrl.Left + 30
                                    triangle21_2.Enabled = False
                                    ' The scan does not stop here, so the remaining candidates are
                                    ' still tested against the snapped position. If several match,
                                    ' the last one in scan order sets chiffre2d and the position.
                                    trg1 = 1
                                Else
                                    ' This rejection comes before any snap. The piece returns to
                                    ' triangle21_1's spot with Enabled unchanged, and nothing is
                                    ' counted.
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second contact for attempt 1 is a placed triangle whose left lies exactly 30 pixels
        ' right of the snapped piece, at the same top. It only matches a triangle already aligned
        ' on that step.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is the one facing the piece's d edge, so
                                ' its colour decides this contact.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle21_2.Left + 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                    ' A g edge must carry colour 3 or 4. Its number, chiffre3g, is
                                    ' later paired with the piece's d number, 7.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already snapped and disabled, so this
                                        ' rejection also re-enables it before moving it back to
                                        ' triangle21_1's spot. The flags set so far are abandoned
                                        ' by the early exit.
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        triangle21_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third contact for attempt 1 is a placed triangle exactly 53 pixels above, at the
        ' same left, matched on its b edge with colour 2 or 4. Its number goes into chiffre4b,
        ' which is paired with chiffre1h (5).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle21_2.Top - 53 = ctrl3.Top And triangle21_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        triangle21_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap guard runs whatever attempt 1 found. It scans placed triangles with even
        ' suffixes (_2, _4, _6) at exactly the piece's position and undoes the drop if one is
        ' there. It also runs when nothing snapped, so a drop landing exactly on such a triangle
        ' is sent back before attempts 2 and 3 can run.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle21_2 itself falls inside this scan's range, so the name
                            ' check keeps the piece from matching its own position.
                            If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                triangle21_2.Enabled = True
                                triangle21_2.Top = triangle21_1.Top
                                triangle21_2.Left = triangle21_1.Left
                                triangle21_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Attempt 1 succeeded, so a new calculseul form is shown and then filled. The first
        ' exercise is always present; the second and third appear only when trd1 and trh1 were
        ' set.
        If trg1 = 1 Then
            Dim vt3 As calculseul = New calculseul
            vt3.Show()
            ' operation chooses the exercise kind. 1 gives an addition in a fixed order, 2 a
            ' subtraction, 3 a multiplication and 4 a division written with ":".
            If operation = 1 Then
                vt3.chiffre1.Text = chiffre2d
                vt3.chiffre2.Text = chiffre1g
                vt3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater is written first. For example,
                ' a neighbour's 9 against the piece's 2 shows 9 - 2. On a tie, the piece's number
                ' is written first.
                If chiffre2d > chiffre1g Then
                    vt3.chiffre1.Text = chiffre2d
                    vt3.chiffre2.Text = chiffre1g
                Else
                    vt3.chiffre1.Text = chiffre1g
                    vt3.chiffre2.Text = chiffre2d
                End If
                vt3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The multiplication order is a coin flip. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2, and 1 keeps the neighbour's number first. Randomize reseeds from
                ' the timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    vt3.chiffre1.Text = chiffre2d
                    vt3.chiffre2.Text = chiffre1g
                Else
                    vt3.chiffre1.Text = chiffre1g
                    vt3.chiffre2.Text = chiffre2d
                End If
                vt3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction. Nothing here checks
                ' whether the quotient is whole.
                If chiffre2d > chiffre1g Then
                    vt3.chiffre1.Text = chiffre2d
                    vt3.chiffre2.Text = chiffre1g
                Else
                    vt3.chiffre1.Text = chiffre1g
                    vt3.chiffre2.Text = chiffre2d
                End If
                vt3.signe1.Text = ":"
            End If
            ' The second exercise pairs the right neighbour's g number with the piece's d number,
            ' 7, using the same rules for each operation as the first exercise.
            If trd1 = 1 Then
                If operation = 1 Then
                    vt3.chiffre3.Text = chiffre3g
                    vt3.chiffre4.Text = chiffre1d
                    vt3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        vt3.chiffre3.Text = chiffre3g
                        vt3.chiffre4.Text = chiffre1d
                    Else
                        vt3.chiffre3.Text = chiffre1d
                        vt3.chiffre4.Text = chiffre3g
                    End If
                    vt3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        vt3.chiffre3.Text = chiffre3g
                        vt3.chiffre4.Text = chiffre1d
                    Else
                        vt3.chiffre3.Text = chiffre1d
                        vt3.chiffre4.Text = chiffre3g
                    End If
                    vt3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        vt3.chiffre3.Text = chiffre3g
                        vt3.chiffre4.Text = chiffre1d
                    Else
                        vt3.chiffre3.Text = chiffre1d
                        vt3.chiffre4.Text = chiffre3g
                    End If
                    vt3.signe2.Text = ":"
                End If
            End If
            ' The third exercise pairs the b number of the neighbour 53 pixels above with the
            ' piece's h number, 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    vt3.chiffre5.Text = chiffre4b
                    vt3.chiffre6.Text = chiffre1h
                    vt3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        vt3.chiffre5.Text = chiffre4b
                        vt3.chiffre6.Text = chiffre1h
                    Else
                        vt3.chiffre5.Text = chiffre1h
                        vt3.chiffre6.Text = chiffre4b
                    End If
                    vt3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        vt3.chiffre5.Text = chiffre4b
                        vt3.chiffre6.Text = chiffre1h
                    Else
                        vt3.chiffre5.Text = chiffre1h
                        vt3.chiffre6.Text = chiffre4b
                    End If
                    vt3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        vt3.chiffre5.Text = chiffre4b
                        vt3.chiffre6.Text = chiffre1h
                    Else
                        vt3.chiffre5.Text = chiffre1h
                        vt3.chiffre6.Text = chiffre4b
                    End If
                    vt3.signe3.Text = ":"
                End If
            End If
            ' Any exercise with no neighbour is blanked with "/" and its result box disabled, so
            ' only the exercises that exist can be answered.
            If trd1 = 0 Then
                vt3.chiffre3.Text = "/"
                vt3.chiffre4.Text = "/"
                vt3.resultat2.Text = "/"
                vt3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                vt3.chiffre5.Text = "/"
                vt3.chiffre6.Text = "/"
                vt3.resultat3.Text = "/"
                vt3.resultat3.Enabled = False
            End If
            ' With neither extra neighbour, the total box is disabled as well, which leaves a
            ' single exercise.
            If trd1 = 0 And trh1 = 0 Then
                vt3.total.Text = "/"
                vt3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of an exercise in use gets
            ' nombrechiffre followed by " x". The labels of blanked exercises stay as they are.
            If chiffremultiple = 1 Then
                vt3.m1.Text = nombrechiffre & " x"
                vt3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    vt3.m3.Text = nombrechiffre & " x"
                    vt3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    vt3.m5.Text = nombrechiffre & " x"
                    vt3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only if attempt 1 did not snap. Here the piece's right side joins a
        ' placed triangle's left side, so the target is the candidate's Left - 30 and the
        ' candidate's g edge is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is the same ±10 pixels, but centred 30 pixels left of
                                ' the candidate. For example, a candidate at Left 200 accepts
                                ' drops with Left 160 to 180.
                                If triangle21_2.Top - ctrl.Top <= 10 And triangle21_2.Top - ctrl.Top >= -10 And triangle21_2.Left - (ctrl.Left - 30) <= 10 And triangle21_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_2.Top = ctrl.Top
                                        triangle21_2.Left = ctrl.Left - 30
                                        triangle21_2.Enabled = False
                                        trg2 = 1
                                        ' The shared gauche field records that this placement came
                                        ' through the right-of-piece path.
                                        gauche = 1
                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second contact for attempt 2 is a placed triangle exactly 30 pixels to the left,
            ' matched on its d edge with colour 1 or 4. Its number, chiffre3d, is paired with the
            ' piece's g number, 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_2.Left - 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third contact uses the same 53-pixels-above test on the b edge as attempt 1 and
            ' writes chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle21_2.Top - 53 = ctrl3.Top And triangle21_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard, now applied to the position left by attempt 2. If
            ' attempt 2 did not snap, it re-tests an unchanged position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                    triangle21_2.Enabled = True
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    triangle21_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled as in attempt 1, but with the side roles mirrored. The first
            ' exercise pairs the neighbour's g number with the piece's d (7), the second pairs the
            ' left neighbour's d with the piece's g (2), and the third pairs b with h (5).
            If trg2 = 1 Then
                Dim vt4 As calculseul = New calculseul
                vt4.Show()
                If operation = 1 Then
                    vt4.chiffre1.Text = chiffre2g
                    vt4.chiffre2.Text = chiffre1d
                    vt4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        vt4.chiffre1.Text = chiffre2g
                        vt4.chiffre2.Text = chiffre1d
                    Else
                        vt4.chiffre1.Text = chiffre1d
                        vt4.chiffre2.Text = chiffre2g
                    End If
                    vt4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        vt4.chiffre1.Text = chiffre2g
                        vt4.chiffre2.Text = chiffre1d
                    Else
                        vt4.chiffre1.Text = chiffre1d
                        vt4.chiffre2.Text = chiffre2g
                    End If
                    vt4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        vt4.chiffre1.Text = chiffre2g
                        vt4.chiffre2.Text = chiffre1d
                    Else
                        vt4.chiffre1.Text = chiffre1d
                        vt4.chiffre2.Text = chiffre2g
                    End If
                    vt4.signe1.Text = ":"
                End If
                ' This second exercise uses chiffre3d against chiffre1g, the reverse of attempt
                ' 1's pairing of chiffre3g with chiffre1d.
                If trd2 = 1 Then
                    If operation = 1 Then
                        vt4.chiffre3.Text = chiffre3d
                        vt4.chiffre4.Text = chiffre1g
                        vt4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vt4.chiffre3.Text = chiffre3d
                            vt4.chiffre4.Text = chiffre1g
                        Else
                            vt4.chiffre3.Text = chiffre1g
                            vt4.chiffre4.Text = chiffre3d
                        End If
                        vt4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            vt4.chiffre3.Text = chiffre3d
                            vt4.chiffre4.Text = chiffre1g
                        Else
                            vt4.chiffre3.Text = chiffre1g
                            vt4.chiffre4.Text = chiffre3d
                        End If
                        vt4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vt4.chiffre3.Text = chiffre3d
                            vt4.chiffre4.Text = chiffre1g
                        Else
                            vt4.chiffre3.Text = chiffre1g
                            vt4.chiffre4.Text = chiffre3d
                        End If
                        vt4.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        vt4.chiffre5.Text = chiffre4b
                        vt4.chiffre6.Text = chiffre1h
                        vt4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            vt4.chiffre5.Text = chiffre4b
                            vt4.chiffre6.Text = chiffre1h
                        Else
                            vt4.chiffre5.Text = chiffre1h
                            vt4.chiffre6.Text = chiffre4b
                        End If
                        vt4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            vt4.chiffre5.Text = chiffre4b
                            vt4.chiffre6.Text = chiffre1h
                        Else
                            vt4.chiffre5.Text = chiffre1h
                            vt4.chiffre6.Text = chiffre4b
                        End If
                        vt4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            vt4.chiffre5.Text = chiffre4b
                            vt4.chiffre6.Text = chiffre1h
                        Else
                            vt4.chiffre5.Text = chiffre1h
                            vt4.chiffre6.Text = chiffre4b
                        End If
                        vt4.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    vt4.chiffre3.Text = "/"
                    vt4.chiffre4.Text = "/"
                    vt4.resultat2.Text = "/"
                    vt4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    vt4.chiffre5.Text = "/"
                    vt4.chiffre6.Text = "/"
                    vt4.resultat3.Text = "/"
                    vt4.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    vt4.total.Text = "/"
                    vt4.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    vt4.m1.Text = nombrechiffre & " x"
                    vt4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        vt4.m3.Text = nombrechiffre & " x"
                        vt4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        vt4.m5.Text = nombrechiffre & " x"
                        vt4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither side attempt snapped. It places the piece 53 pixels
        ' below a placed triangle at the same left and reads the candidate's b edge, which must
        ' have colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is ±10 pixels around a spot 53 pixels below the
                                ' candidate. For example, a candidate at Top 100, Left 200 accepts
                                ' Top 143 to 163 and Left 190 to 210.
                                If triangle21_2.Top - ctrl.Top - 53 <= 10 And triangle21_2.Top - ctrl.Top - 53 >= -10 And triangle21_2.Left - ctrl.Left <= 10 And triangle21_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 pixels below, so the exact
                                        ' side tests that follow can match.
                                        triangle21_2.Top = ctrl.Top + 53
                                        triangle21_2.Left = ctrl.Left
                                        triangle21_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For a piece placed below, the side neighbours are checked next. A d edge lies
            ' exactly 30 pixels to the left, and its number, chiffre3d, is paired with the piece's
            ' g number, 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_2.Left - 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A g edge lies exactly 30 pixels to the right, and its number, chiffre4g, is paired
            ' with the piece's d number, 7. Here trh3 flags a side neighbour rather than one
            ' above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_2.Left + 30 = ctrl3.Left And triangle21_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap guard is repeated for the attempt-3 position, and a hit undoes the
            ' placement before any form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                    triangle21_2.Enabled = True
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    triangle21_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first exercise pairs the b number above with the piece's h (5). The second and
            ' third pair the left and right neighbours' numbers with g and d.
            If trg3 = 1 Then
                Dim vt5 As calculseul = New calculseul
                vt5.Show()
                If operation = 1 Then
                    vt5.chiffre1.Text = chiffre2b
                    vt5.chiffre2.Text = chiffre1h
                    vt5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        vt5.chiffre1.Text = chiffre2b
                        vt5.chiffre2.Text = chiffre1h
                    Else
                        vt5.chiffre1.Text = chiffre1h
                        vt5.chiffre2.Text = chiffre2b
                    End If
                    vt5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        vt5.chiffre1.Text = chiffre2b
                        vt5.chiffre2.Text = chiffre1h
                    Else
                        vt5.chiffre1.Text = chiffre1h
                        vt5.chiffre2.Text = chiffre2b
                    End If
                    vt5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        vt5.chiffre1.Text = chiffre2b
                        vt5.chiffre2.Text = chiffre1h
                    Else
                        vt5.chiffre1.Text = chiffre1h
                        vt5.chiffre2.Text = chiffre2b
                    End If
                    vt5.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        vt5.chiffre3.Text = chiffre3d
                        vt5.chiffre4.Text = chiffre1g
                        vt5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vt5.chiffre3.Text = chiffre3d
                            vt5.chiffre4.Text = chiffre1g
                        Else
                            vt5.chiffre3.Text = chiffre1g
                            vt5.chiffre4.Text = chiffre3d
                        End If
                        vt5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            vt5.chiffre3.Text = chiffre3d
                            vt5.chiffre4.Text = chiffre1g
                        Else
                            vt5.chiffre3.Text = chiffre1g
                            vt5.chiffre4.Text = chiffre3d
                        End If
                        vt5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vt5.chiffre3.Text = chiffre3d
                            vt5.chiffre4.Text = chiffre1g
                        Else
                            vt5.chiffre3.Text = chiffre1g
                            vt5.chiffre4.Text = chiffre3d
                        End If
                        vt5.signe2.Text = ":"
                    End If
                End If
                ' The third exercise is built from the right neighbour (chiffre4g against
                ' chiffre1d). In attempts 1 and 2 this slot held the b-with-h pairing instead.
                If trh3 = 1 Then
                    If operation = 1 Then
                        vt5.chiffre5.Text = chiffre4g
                        vt5.chiffre6.Text = chiffre1d
                        vt5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            vt5.chiffre5.Text = chiffre4g
                            vt5.chiffre6.Text = chiffre1d
                        Else
                            vt5.chiffre5.Text = chiffre1d
                            vt5.chiffre6.Text = chiffre4g
                        End If
                        vt5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            vt5.chiffre5.Text = chiffre4g
                            vt5.chiffre6.Text = chiffre1d
                        Else
                            vt5.chiffre5.Text = chiffre1d
                            vt5.chiffre6.Text = chiffre4g
                        End If
                        vt5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            vt5.chiffre5.Text = chiffre4g
                            vt5.chiffre6.Text = chiffre1d
                        Else
                            vt5.chiffre5.Text = chiffre1d
                            vt5.chiffre6.Text = chiffre4g
                        End If
                        vt5.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    vt5.chiffre3.Text = "/"
                    vt5.chiffre4.Text = "/"
                    vt5.resultat2.Text = "/"
                    vt5.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    vt5.chiffre5.Text = "/"
                    vt5.chiffre6.Text = "/"
                    vt5.resultat3.Text = "/"
                    vt5.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    vt5.total.Text = "/"
                    vt5.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    vt5.m1.Text = nombrechiffre & " x"
                    vt5.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        vt5.m3.Text = nombrechiffre & " x"
                        vt5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        vt5.m5.Text = nombrechiffre & " x"
                        vt5.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, either because nothing was in range or because the piece was too
        ' low, so it returns to triangle21_1's spot. Colour and overlap rejections have already
        ' left through Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_2.Top = triangle21_1.Top
            triangle21_2.Left = triangle21_1.Left
        End If
        ' The count rises only for a successful placement, since every rejection path leaves
        ' through Exit Sub before this point. The compteur label then shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
