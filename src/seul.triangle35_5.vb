' Handles the release of the draggable piece triangle35_5 on Panel1. It tries to place the piece
' against an already placed (disabled) piece named with _2, _4 or _6 in up to three ways: to the
' right of it, to the left of it, then above it, accepting the anchor only when couleur_triangle
' reports a matching colour for the touching side. After anchoring it looks for further placed
' neighbours at exact offsets beside and below. On a colour mismatch or an exact overlap with a
' placed piece named with _1, _3 or _5, it sends the piece back to triangle35_2's position and
' stops. Otherwise it opens a calculseul form with one to three exercises that pair the
' neighbours' values with this piece's fixed values held in chiffre1g, chiffre1d and chiffre1b.
' Shared fields carry the data: couleur1 or chiffre is set just before couleur_triangle or
' chiffrage runs, and couleur, chiffred, chiffreg or chiffreh is read just after.
Imports System.Drawing.Color
Imports System.Media

Partial Public Class seul
    Inherits Form

#Region "triangle35_5_MouseUp"
    ''' <summary>
    ''' Every mouse release over triangle35_5 ends up here. Each Exit Sub below also skips the later
    ''' attempts, the exercise form and the counter update at the end, so an early return leaves
    ''' compteurtriangle unchanged.
    ''' </summary>
    Private Sub triangle35_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_5.MouseUpEvent
        ' Right button hides this piece and shows triangle35_6 in its place. The snap scans below do
        ' not run for triangle35_5 after a right release.
        If e.button = 2 Then
            triangle35_5.Visible = False
            triangle35_6.Visible = True
            triangle35_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any button other than 1 or 2
        ' still runs all the placement scans but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release so nothing from an earlier drop leaks in.
        ' trg1, trg2 and trg3 record which of the three anchoring attempts succeeded; the trd and
        ' trh flags record whether the matching side and bottom neighbours were found for that
        ' attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed second operands of every exercise: chiffre1g is paired with a
        ' neighbour on the left, chiffre1d with one on the right and chiffre1b with one below,
        ' whichever attempt placed the piece.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 4
        ' First attempt: the piece sits 30 pixels right of a placed anchor. Names are built for
        ' numbers 1 to 61 with suffixes _2, _4 and _6, which is 183 names, and each name costs a
        ' full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. An anchor must also lie
                        ' more than one triangle1_1 height above socle1's top: with socle1.Top at
                        ' 500 and a height of 50, only anchors with a Top below 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid starting at position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d". The last letter names the anchor's
                            ' side whose colour is asked for; it is d here because the anchor's
                            ' right side touches this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be assigned before this call and couleur is tested
                            ' right after it, so the two steps cannot be reordered.
                            couleur_triangle()
                            ' This is a 10-pixel window each way around the spot 30 pixels right
                            ' of the candidate. For example, a candidate at Top 100 and Left 200
                            ' with this piece at Top 105 and Left 236 gives differences of 5 and
                            ' 6, both inside, so the piece snaps to Top 100 and Left 230.
                            If (triangle35_5.Top - ctrl.Top <= 10) And (triangle35_5.Top - ctrl.Top >= -10) And (triangle35_5.Left - (ctrl.Left + 30) <= 10) And triangle35_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts the anchor. Any other value on a
                                ' candidate within reach rejects the whole drop at once, even if a
                                ' later candidate would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the chiffre name set just above, and for a d
                                    ' side its value is taken from chiffred. That value is kept in
                                    ' chiffre2d as the first operand source of exercise row one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle35_5.Top = ctrl.Top
                                    triangle35_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state these scans use to recognise anchors and neighbours.
                                    triangle35_5.Enabled = False
                                    ' The loops keep running after a match. Any later candidate
                                    ' within the window goes through the same test again and can
                                    ' overwrite the position and chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a rejected drop the piece goes back to triangle35_2's
                                    ' position and the handler ends there.
                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-side check, run only after the piece sits right of an anchor. The Left and Top
        ' comparisons are exact, which works because the snap copied the anchor's Top and set Left
        ' from it.
        If trg1 = 1 Then
            'ctd
            For c = 1 To 61
                ' Unlike the anchor scan, this neighbour scan and the ones below apply no height
                ' limit against socle1.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix asks for the neighbour's left side, the one that
                                ' touches this piece's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, after snapping to Top 100 and Left 230, a neighbour
                                ' counts only at exactly Top 100 and Left 260.
                                If (triangle35_5.Left + 30) = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                    ' Colour 2 or 4 on the neighbour's g side is accepted. Its
                                    ' value goes to chiffre3g, and trd1 turns on exercise row two,
                                    ' which pairs it with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the placement: the piece
                                        ' returns to triangle35_2's position and is enabled again
                                        ' so it can be dragged. trg1 stays 1, but nothing after
                                        ' this point runs.
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        triangle35_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'cth
        If trg1 = 1 Then
            ' Bottom check: a placed piece with a Top exactly 53 pixels lower and the same Left
            ' must show colour 1 or 4 on its h side. A match fills chiffre4h and turns on exercise
            ' row three through trh1.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, with this piece at Top 100 and Left 230, only a
                                ' piece at Top 153 and Left 230 is considered.
                                If ctrl3.Top = (triangle35_5.Top + 53) And ctrl3.Left = triangle35_5.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' The undo is the same as for a mismatching side
                                        ' neighbour: the piece is sent back, re-enabled, and the
                                        ' handler ends.
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        triangle35_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' bloquation du triangle
        For h = 1 To 61
            ' Overlap check over names ending in _1, _3 or _5. It runs whether or not the first
            ' attempt anchored the piece, because it sits outside the If on trg1.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle35_5 is itself one of these odd names, so it is excluded
                            ' explicitly; otherwise, once disabled by the snap, it would always
                            ' block itself.
                            If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                ' An exact overlap re-enables the piece and sends it back. When
                                ' trg1 is still 0 at this point, the overlap also stops the left
                                ' and above attempts from being tried.
                                triangle35_5.Enabled = True
                                triangle35_5.Top = triangle35_2.Top
                                triangle35_5.Left = triangle35_2.Left
                                triangle35_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' calcul seul
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each accepted placement. Its operand,
            ' sign and result controls are then filled row by row from the values collected above.
            Dim calcul11 As New calculseul
            calcul11.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the first row's operand and sign fields as they were.
            If operation = 1 Then
                calcul11.chiffre1.Text = chiffre2d
                calcul11.chiffre2.Text = chiffre1g
                calcul11.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever operand compares greater goes first. chiffre2d 7
                ' against chiffre1g 3 shows 7 - 3; chiffre2d 2 shows 3 - 2. On a tie the Else
                ' branch puts chiffre1g first, which shows the same values.
                If chiffre2d > chiffre1g Then
                    calcul11.chiffre1.Text = chiffre2d
                    calcul11.chiffre2.Text = chiffre1g
                Else
                    calcul11.chiffre1.Text = chiffre1g
                    calcul11.chiffre2.Text = chiffre2d
                End If
                calcul11.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0,1), so 2 * Rnd() + 1 lies in [1,3) and Int yields 1 or
                ' 2. This picks the operand order at random; for example, Rnd 0.7 gives Int(2.4) =
                ' 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul11.chiffre1.Text = chiffre2d
                    calcul11.chiffre2.Text = chiffre1g
                Else
                    calcul11.chiffre1.Text = chiffre1g
                    calcul11.chiffre2.Text = chiffre2d
                End If
                calcul11.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul11.chiffre1.Text = chiffre2d
                    calcul11.chiffre2.Text = chiffre1g
                Else
                    calcul11.chiffre1.Text = chiffre1g
                    calcul11.chiffre2.Text = chiffre2d
                End If
                calcul11.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-side neighbour matched. It pairs chiffre3g
            ' with chiffre1d, using the same per-operation ordering as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul11.chiffre3.Text = chiffre3g
                    calcul11.chiffre4.Text = chiffre1d
                    calcul11.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul11.chiffre3.Text = chiffre3g
                        calcul11.chiffre4.Text = chiffre1d
                    Else
                        calcul11.chiffre3.Text = chiffre1d
                        calcul11.chiffre4.Text = chiffre3g
                    End If
                    calcul11.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The random order is drawn again for each row, so the rows can come out in
                    ' different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul11.chiffre3.Text = chiffre3g
                        calcul11.chiffre4.Text = chiffre1d
                    Else
                        calcul11.chiffre3.Text = chiffre1d
                        calcul11.chiffre4.Text = chiffre3g
                    End If
                    calcul11.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul11.chiffre3.Text = chiffre3g
                        calcul11.chiffre4.Text = chiffre1d
                    Else
                        calcul11.chiffre3.Text = chiffre1d
                        calcul11.chiffre4.Text = chiffre3g
                    End If
                    calcul11.signe2.Text = ":"
                End If
            End If

            ' Row three is filled only when the piece below matched. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul11.chiffre5.Text = chiffre4h
                    calcul11.chiffre6.Text = chiffre1b
                    calcul11.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul11.chiffre5.Text = chiffre4h
                        calcul11.chiffre6.Text = chiffre1b
                    Else
                        calcul11.chiffre5.Text = chiffre1b
                        calcul11.chiffre6.Text = chiffre4h
                    End If
                    calcul11.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul11.chiffre5.Text = chiffre4h
                        calcul11.chiffre6.Text = chiffre1b
                    Else
                        calcul11.chiffre5.Text = chiffre1b
                        calcul11.chiffre6.Text = chiffre4h
                    End If
                    calcul11.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul11.chiffre5.Text = chiffre4h
                        calcul11.chiffre6.Text = chiffre1b
                    Else
                        calcul11.chiffre5.Text = chiffre1b
                        calcul11.chiffre6.Text = chiffre4h
                    End If
                    calcul11.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operand fields and in its result box,
            ' and that result box is disabled.
            If trd1 = 0 Then
                calcul11.chiffre3.Text = "/"
                calcul11.chiffre4.Text = "/"
                calcul11.resultat2.Text = "/"
                calcul11.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul11.chiffre5.Text = "/"
                calcul11.chiffre6.Text = "/"
                calcul11.resultat3.Text = "/"
                calcul11.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row exists, which leaves row one
            ' as the single exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul11.total.Text = "/"
                calcul11.total.Enabled = False

            End If

            ' When chiffremultiple is 1, both operand labels of row one, and of each extra row
            ' that was filled, get nombrechiffre followed by " x"; for example, nombrechiffre 2
            ' gives "2 x". Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calcul11.m1.Text = nombrechiffre & " x"
                calcul11.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul11.m3.Text = nombrechiffre & " x"
                    calcul11.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calcul11.m5.Text = nombrechiffre & " x"
                    calcul11.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If

        ' Second attempt, reached only when no anchor was found in the first: the piece may sit 30
        ' pixels left of a placed piece, which must show colour 2 or 4 on its g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a candidate at Top 100 and Left 200 with this piece
                                ' at Top 96 and Left 165 is 4 and 5 pixels from the target Left of
                                ' 170, so the piece snaps to Top 100 and Left 170.
                                If (triangle35_5.Top - ctrl.Top <= 10) And (triangle35_5.Top - ctrl.Top >= -10) And (triangle35_5.Left - (ctrl.Left - 30) <= 10) And triangle35_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_5.Top = ctrl.Top
                                        triangle35_5.Left = ctrl.Left - 30
                                        triangle35_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and the reset at
                                        ' the top of the handler does not clear it.
                                        gauche = 1
                                    Else
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the side check looks 30 pixels further left on the
            ' same row. It checks the neighbour's d side for colour 3 or 4 and fills chiffre3d and
            ' trd2.
            If trg2 = 1 Then
                'ctd
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, after snapping to Left 170 on Top 100, the only
                                    ' neighbour considered is the one at exactly Left 140 and Top
                                    ' 100.
                                    If (triangle35_5.Left - 30) = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'cth
            If trg2 = 1 Then
                ' The bottom check is the same as in the first attempt; here it fills chiffre4h
                ' and sets trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If ctrl3.Top = (triangle35_5.Top + 53) And ctrl3.Left = triangle35_5.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' bloquation du triangle
            For h = 1 To 61
                ' The overlap check is the same as after the first attempt, now applied to the
                ' left-hand position. It runs even when trg2 stayed 0.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                    triangle35_5.Enabled = True
                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    triangle35_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul seul
            If trg2 = 1 Then
                ' Exercises for a left-hand placement: row one pairs chiffre2g with chiffre1d, row
                ' two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with
                ' chiffre1b.
                Dim calcul22 As New calculseul
                calcul22.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul22.chiffre1.Text = chiffre2g
                    calcul22.chiffre2.Text = chiffre1d
                    calcul22.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The greater-first ordering for subtraction matches row one of the first
                    ' attempt, now with chiffre2g and chiffre1d.
                    If chiffre2g > chiffre1d Then
                        calcul22.chiffre1.Text = chiffre2g
                        calcul22.chiffre2.Text = chiffre1d
                    Else
                        calcul22.chiffre1.Text = chiffre1d
                        calcul22.chiffre2.Text = chiffre2g
                    End If
                    calcul22.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul22.chiffre1.Text = chiffre2g
                        calcul22.chiffre2.Text = chiffre1d
                    Else
                        calcul22.chiffre1.Text = chiffre1d
                        calcul22.chiffre2.Text = chiffre2g
                    End If
                    calcul22.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul22.chiffre1.Text = chiffre2g
                        calcul22.chiffre2.Text = chiffre1d
                    Else
                        calcul22.chiffre1.Text = chiffre1d
                        calcul22.chiffre2.Text = chiffre2g
                    End If
                    calcul22.signe1.Text = ":"
                End If

                ' Row two uses chiffre3d from the left neighbour found in this attempt, paired
                ' with this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul22.chiffre3.Text = chiffre3d
                        calcul22.chiffre4.Text = chiffre1g
                        calcul22.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul22.chiffre3.Text = chiffre3d
                            calcul22.chiffre4.Text = chiffre1g
                        Else
                            calcul22.chiffre3.Text = chiffre1g
                            calcul22.chiffre4.Text = chiffre3d
                        End If
                        calcul22.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul22.chiffre3.Text = chiffre3d
                            calcul22.chiffre4.Text = chiffre1g
                        Else
                            calcul22.chiffre3.Text = chiffre1g
                            calcul22.chiffre4.Text = chiffre3d
                        End If
                        calcul22.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul22.chiffre3.Text = chiffre3d
                            calcul22.chiffre4.Text = chiffre1g
                        Else
                            calcul22.chiffre3.Text = chiffre1g
                            calcul22.chiffre4.Text = chiffre3d
                        End If
                        calcul22.signe2.Text = ":"
                    End If
                End If

                ' Row three is the same as in the first attempt, gated by trh2 instead of trh1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul22.chiffre5.Text = chiffre4h
                        calcul22.chiffre6.Text = chiffre1b
                        calcul22.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul22.chiffre5.Text = chiffre4h
                            calcul22.chiffre6.Text = chiffre1b
                        Else
                            calcul22.chiffre5.Text = chiffre1b
                            calcul22.chiffre6.Text = chiffre4h
                        End If
                        calcul22.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul22.chiffre5.Text = chiffre4h
                            calcul22.chiffre6.Text = chiffre1b
                        Else
                            calcul22.chiffre5.Text = chiffre1b
                            calcul22.chiffre6.Text = chiffre4h
                        End If
                        calcul22.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul22.chiffre5.Text = chiffre4h
                            calcul22.chiffre6.Text = chiffre1b
                        Else
                            calcul22.chiffre5.Text = chiffre1b
                            calcul22.chiffre6.Text = chiffre4h
                        End If
                        calcul22.signe3.Text = ":"
                    End If
                End If

                ' The "/" placeholders and the disabled result and total boxes follow the same
                ' rules as in the first attempt, using trd2 and trh2.
                If trd2 = 0 Then
                    calcul22.chiffre3.Text = "/"
                    calcul22.chiffre4.Text = "/"
                    calcul22.resultat2.Text = "/"
                    calcul22.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul22.chiffre5.Text = "/"
                    calcul22.chiffre6.Text = "/"
                    calcul22.resultat3.Text = "/"
                    calcul22.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul22.total.Text = "/"
                    calcul22.total.Enabled = False

                End If

                ' The m labels follow the same rule as in the first attempt, with rows gated by
                ' trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul22.m1.Text = nombrechiffre & " x"
                    calcul22.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul22.m3.Text = nombrechiffre & " x"
                        calcul22.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calcul22.m5.Text = nombrechiffre & " x"
                        calcul22.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' Third attempt, reached only when both side attempts failed: the piece may sit directly
        ' above a placed piece, which must show colour 1 or 4 on its h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares this piece's Top with the spot 53 pixels
                                ' above the candidate. For example, a candidate at Top 200 with
                                ' this piece at Top 150 gives 150 - 200 + 53 = 3, inside the
                                ' window, so Top becomes 147. Left must be within 10 of the
                                ' candidate's Left and is then copied from it.
                                If (triangle35_5.Top - ctrl.Top + 53 <= 10) And (triangle35_5.Top - ctrl.Top + 53 >= -10) And (triangle35_5.Left - ctrl.Left <= 10) And triangle35_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle35_5.Top = ctrl.Top - 53
                                        triangle35_5.Left = ctrl.Left
                                        triangle35_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left-side check is as in the second attempt: a piece exactly 30 pixels left on
            ' the same row, with colour 3 or 4 on its d side, fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                'ctd
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle35_5.Left - 30) = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'cth
            If trg3 = 1 Then
                ' This check looks 30 pixels to the right on the same row, at the g side with
                ' colour 2 or 4. A match fills chiffre3g and sets trd3, the same flag the
                ' left-side check uses.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle35_5.Left + 30) = ctrl3.Left And triangle35_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' bloquation du triangle
            For h = 1 To 61
                ' The overlap check is the same as before, applied to the position above the
                ' anchor.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                    triangle35_5.Enabled = True
                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    triangle35_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul seul
            If trg3 = 1 Then
                ' Exercises for a placement above an anchor: row one pairs chiffre2h with
                ' chiffre1b, and the other rows are gated by trd3 and trh3.
                Dim calcul33 As New calculseul
                calcul33.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul33.chiffre1.Text = chiffre2h
                    calcul33.chiffre2.Text = chiffre1b
                    calcul33.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre2h and chiffre1b are ordered greater-first for subtraction, as in the
                    ' other attempts.
                    If chiffre2h > chiffre1b Then
                        calcul33.chiffre1.Text = chiffre2h
                        calcul33.chiffre2.Text = chiffre1b
                    Else
                        calcul33.chiffre1.Text = chiffre1b
                        calcul33.chiffre2.Text = chiffre2h
                    End If
                    calcul33.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul33.chiffre1.Text = chiffre2h
                        calcul33.chiffre2.Text = chiffre1b
                    Else
                        calcul33.chiffre1.Text = chiffre1b
                        calcul33.chiffre2.Text = chiffre2h
                    End If
                    calcul33.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul33.chiffre1.Text = chiffre2h
                        calcul33.chiffre2.Text = chiffre1b
                    Else
                        calcul33.chiffre1.Text = chiffre1b
                        calcul33.chiffre2.Text = chiffre2h
                    End If
                    calcul33.signe1.Text = ":"
                End If

                ' Row two pairs chiffre3d with chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul33.chiffre3.Text = chiffre3d
                        calcul33.chiffre4.Text = chiffre1g
                        calcul33.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul33.chiffre3.Text = chiffre3d
                            calcul33.chiffre4.Text = chiffre1g
                        Else
                            calcul33.chiffre3.Text = chiffre1g
                            calcul33.chiffre4.Text = chiffre3d
                        End If
                        calcul33.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul33.chiffre3.Text = chiffre3d
                            calcul33.chiffre4.Text = chiffre1g
                        Else
                            calcul33.chiffre3.Text = chiffre1g
                            calcul33.chiffre4.Text = chiffre3d
                        End If
                        calcul33.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul33.chiffre3.Text = chiffre3d
                            calcul33.chiffre4.Text = chiffre1g
                        Else
                            calcul33.chiffre3.Text = chiffre1g
                            calcul33.chiffre4.Text = chiffre3d
                        End If
                        calcul33.signe2.Text = ":"
                    End If
                End If

                ' Row three pairs chiffre4h with chiffre1b whenever trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul33.chiffre5.Text = chiffre4h
                        calcul33.chiffre6.Text = chiffre1b
                        calcul33.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul33.chiffre5.Text = chiffre4h
                            calcul33.chiffre6.Text = chiffre1b
                        Else
                            calcul33.chiffre5.Text = chiffre1b
                            calcul33.chiffre6.Text = chiffre4h
                        End If
                        calcul33.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul33.chiffre5.Text = chiffre4h
                            calcul33.chiffre6.Text = chiffre1b
                        Else
                            calcul33.chiffre5.Text = chiffre1b
                            calcul33.chiffre6.Text = chiffre4h
                        End If
                        calcul33.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul33.chiffre5.Text = chiffre4h
                            calcul33.chiffre6.Text = chiffre1b
                        Else
                            calcul33.chiffre5.Text = chiffre1b
                            calcul33.chiffre6.Text = chiffre4h
                        End If
                        calcul33.signe3.Text = ":"
                    End If
                End If

                ' The placeholders and disabled boxes follow the earlier rules, here driven by
                ' trd3 and trh3.
                If trd3 = 0 Then
                    calcul33.chiffre3.Text = "/"
                    calcul33.chiffre4.Text = "/"
                    calcul33.resultat2.Text = "/"
                    calcul33.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul33.chiffre5.Text = "/"
                    calcul33.chiffre6.Text = "/"
                    calcul33.resultat3.Text = "/"
                    calcul33.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul33.total.Text = "/"
                    calcul33.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the other attempts, with rows gated by
                ' trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul33.m1.Text = nombrechiffre & " x"
                    calcul33.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul33.m3.Text = nombrechiffre & " x"
                        calcul33.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        calcul33.m5.Text = nombrechiffre & " x"
                        calcul33.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' The counter rises by exactly one per accepted placement. At most one of trg1, trg2 and
        ' trg3 can be 1, because each later attempt runs only when the earlier ones found no
        ' anchor.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt found an anchor, the piece returns to triangle35_2's position. No
        ' attempt disabled it on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_5.Top = triangle35_2.Top
            triangle35_5.Left = triangle35_2.Left
        End If


    End Sub
#End Region

End Class
