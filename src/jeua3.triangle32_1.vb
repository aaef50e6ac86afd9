' Handles the release of the draggable triangle32_1 piece on Panel1. A right click swaps it for
' triangle32_2; any other release tries to snap it beside an already placed triangle and checks
' that its touching edges fit. Three placements are tried in order, each only when the earlier
' ones found no anchor: to the right of a placed even-numbered triangle, to its left, then above
' it. After a snap, the other neighbours are checked by exact position. couleur_triangle gives
' each edge's colour code and chiffrage its number. A colour mismatch, or an odd-numbered triangle
' on the same spot, sends the piece back to triangle32_2's position. An accepted drop opens a
' calculseul form with one arithmetic line per matched edge and increases the placed-piece
' counter.
Imports AxTransPicture
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Flags trgN, trdN and trhN (N = 1, 2, 3 for the right, left and above placements) carry each
    ''' scan's outcome down to the code that fills the calculseul form. Every rejection leaves
    ''' through Exit Sub, so the form and the counter are reached only by drops that passed every
    ''' check.
    ''' </summary>
    Private Sub triangle32_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_1.MouseUpEvent
        ' The three placement branches exclude each other: the second runs only when trg1 is 0,
        ' and the third only when trg1 and trg2 are both 0. So at most one of these forms is
        ' created per release.
        Dim calcul1, calcul2, calcul3 As calculseul
        ' A right click hides triangle32_1 and shows triangle32_2 in front. The handler leaves here,
        ' so the drop checks below do not run.
        If e.button = 2 Then
            triangle32_1.Visible = False
            triangle32_2.Visible = True
            triangle32_2.BringToFront()
            Exit Sub
        End If

        ' A left release clears _mouseDown before any drop check, so the drag ends even when the
        ' drop is rejected further down. A release of any button other than 1 or 2 runs the checks
        ' without touching it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every flag is reset on each release. Without this, a flag left at 1 by the previous drop
        ' would open a form, or add a line, for a neighbour that is not there this time.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the operands paired with each neighbour's number on the calculseul form. They
        ' are set to 1 here on every release and are only read afterwards in this handler.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1



        ' Builds every name from triangle1_2 to triangle61_6 with an even suffix (2, 4 or 6), 183
        ' names in all, and compares each against every control in Panel1. Odd suffixes are
        ' handled separately by the overlap scan further down.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                ' Controls are found by comparing names, so a generated name with no matching
                ' control in Panel1 is simply never matched.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled triangle counts as already placed; this handler disables
                        ' triangle32_1 itself when it snaps. A triangle whose top is not at least
                        ' one triangle1_1 height above socle1's top is not used as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle14_4 gives coul14_4d. The last letter names the edge tested:
                            ' d when the piece lies to the triangle's right, g when it lies to its
                            ' left, h when it lies above it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before couleur_triangle() and couleur is tested
                            ' after it, so the two act as the call's input and result. The call
                            ' runs for every placed triangle, whether or not it is near the piece.
                            couleur_triangle()
                            ' The piece must lie within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor, at the same height. Example: anchor at Left
                            ' 200, Top 100 and piece dropped at Left 236, Top 95 give 236 - 230 =
                            ' 6 and 95 - 100 = -5. Both are in range, so the piece snaps to Left
                            ' 230, Top 100.
                            If triangle32_1.Top - ctrl.Top <= 10 And triangle32_1.Top - ctrl.Top >= -10 And triangle32_1.Left - (ctrl.Left + 30) <= 10 And triangle32_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Accepted codes per edge in this handler: 2 or 4 for a d edge, 3
                                ' or 4 for g, and 1 or 4 for h. So code 4 fits on every side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre follows the same naming pattern as couleur1 and is
                                    ' set before chiffrage(). The number read back is chiffred for
                                    ' a d edge, chiffreg for g and chiffreh for h.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact cell matters, because the neighbour
                                    ' and overlap scans that follow compare positions with = and
                                    ' not with the 10-pixel tolerance.
                                    triangle32_1.Top = ctrl.Top
                                    triangle32_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans use to recognise other placed triangles.
                                    triangle32_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor returns the piece to
                                    ' triangle32_2's position, which is its home in every
                                    ' rejection. The handler then leaves before the counter or any
                                    ' form is touched.
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Second edge: a placed even-numbered triangle exactly 30 pixels to the right, at the same
        ' Top, must show a fitting g edge. If no triangle sits there, trd1 simply stays 0.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the piece snapped at Left 230, Top 100, only a
                                ' triangle at Left 260, Top 100 is tested.
                                If triangle32_1.Left + 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' A neighbour that is present but does not fit rejects the
                                        ' whole drop; it is not just skipped.
                                        trd1 = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        ' The snap above disabled the piece, so a rejection here
                                        ' must enable it again before sending it home.
                                        triangle32_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third edge: the triangle directly below the piece, 53 pixels lower at the same Left,
        ' must show a fitting h edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece at Top 100 is matched only by a triangle at Top
                                ' 153 with the same Left.
                                If triangle32_1.Top + 53 = ctrl3.Top And triangle32_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        triangle32_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over odd suffixes 1, 3 and 5: a placed odd-numbered triangle at exactly
        ' the piece's position rejects the drop. This check runs whether or not the piece snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle32_1 is itself one of these names (h = 32, i = 1), and after
                            ' a snap it is disabled at its own position. Without the name test,
                            ' every snapped drop would be rejected here.
                            If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                triangle32_1.Enabled = True
                                triangle32_1.Top = triangle32_2.Top
                                triangle32_1.Left = triangle32_2.Left
                                triangle32_1.Enabled = True
                                ' Leaving here skips the form and the counter even though trg1 is
                                ' already 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a snapped drop that passed every check gets a calculseul form. Its first line pairs
        ' the anchor's d number, chiffre2d, with chiffre1g.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            ' operation selects the operator: 1 for +, 2 for -, 3 for x and 4 for :. Any other
            ' value sets none of this line's operands or its sign here.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts the larger operand first, and on a tie the else branch puts
                    ' chiffre1g first. Example: chiffre2d = 5 and chiffre1g = 1 show 5 - 1.
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If
                    calcul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Rnd() returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with
                        ' even chance. For multiplication this only swaps the order of the two
                        ' factors.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre1.Text = chiffre2d
                            calcul1.chiffre2.Text = chiffre1g
                        Else
                            calcul1.chiffre1.Text = chiffre1g
                            calcul1.chiffre2.Text = chiffre2d
                        End If
                        calcul1.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also puts the larger operand first; for example, 8 and 1
                            ' show 8 : 1.
                            If chiffre2d > chiffre1g Then
                                calcul1.chiffre1.Text = chiffre2d
                                calcul1.chiffre2.Text = chiffre1g
                            Else
                                calcul1.chiffre1.Text = chiffre1g
                                calcul1.chiffre2.Text = chiffre2d
                            End If
                            calcul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second line is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number, chiffre3g, with chiffre1d under the same operator rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g
                        End If
                        calcul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul1.chiffre3.Text = chiffre3g
                                calcul1.chiffre4.Text = chiffre1d
                            Else
                                calcul1.chiffre3.Text = chiffre1d
                                calcul1.chiffre4.Text = chiffre3g
                            End If
                            calcul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Third line: the neighbour below, with chiffre4h paired with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul1.chiffre5.Text = chiffre4h
                                calcul1.chiffre6.Text = chiffre1b
                            Else
                                calcul1.chiffre5.Text = chiffre1b
                                calcul1.chiffre6.Text = chiffre4h
                            End If
                            calcul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calcul1.chiffre5.Text = chiffre4h
                                    calcul1.chiffre6.Text = chiffre1b
                                Else
                                    calcul1.chiffre5.Text = chiffre1b
                                    calcul1.chiffre6.Text = chiffre4h
                                End If
                                calcul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A line with no matching neighbour shows / in both operands and in its result box.
            ' The result box is also disabled, so it cannot be filled in.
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
            ' The total box is disabled when only the first line exists, so it stays active only
            ' when at least two lines were filled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a multiplier label; for example,
            ' nombrechiffre = 3 gives "3 x". Labels of lines marked / are left unchanged.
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
        ' Second placement, tried only when the first found no anchor: the piece sits 30 pixels
        ' left of a placed even-numbered triangle and must match that triangle's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100 and piece dropped at Left
                                ' 165, Top 104 give 165 - 170 = -5 and 104 - 100 = 4. Both are in
                                ' range, so the piece snaps to Left 170, Top 100.
                                If triangle32_1.Top - ctrl.Top <= 10 And triangle32_1.Top - ctrl.Top >= -10 And triangle32_1.Left - (ctrl.Left - 30) <= 10 And triangle32_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_1.Top = ctrl.Top
                                        triangle32_1.Left = ctrl.Left - 30
                                        triangle32_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch and is not read
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' In this branch the side neighbour lies exactly 30 pixels to the left and must show a
            ' fitting d edge. Its number is kept in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_1.Left - 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour below is checked as in the first branch, and the result goes into
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle32_1.Top + 53 = ctrl3.Top And triangle32_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as after the first branch, run against the piece's position,
            ' snapped or not.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                    triangle32_1.Enabled = True
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    triangle32_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the left placement: the anchor's g number chiffre2g is paired with
            ' chiffre1d, the side neighbour's chiffre3d with chiffre1g, and the number from below
            ' with chiffre1b.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Same larger-first rule as the first form; on a tie chiffre1d comes
                        ' first.
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d
                                Else
                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g
                                End If
                                calcul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul2.chiffre5.Text = chiffre4h
                                calcul2.chiffre6.Text = chiffre1b
                            Else
                                calcul2.chiffre5.Text = chiffre1b
                                calcul2.chiffre6.Text = chiffre4h
                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul2.chiffre5.Text = chiffre4h
                                    calcul2.chiffre6.Text = chiffre1b
                                Else
                                    calcul2.chiffre5.Text = chiffre1b
                                    calcul2.chiffre6.Text = chiffre4h
                                End If
                                calcul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul2.chiffre5.Text = chiffre4h
                                        calcul2.chiffre6.Text = chiffre1b
                                    Else
                                        calcul2.chiffre5.Text = chiffre1b
                                        calcul2.chiffre6.Text = chiffre4h
                                    End If
                                    calcul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' As in the first form, a missing neighbour turns its line into / and disables its
                ' result box.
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

        ' Third placement, tried only when neither side placement found an anchor: the piece sits
        ' 53 pixels above a placed even-numbered triangle and must match that triangle's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: anchor at Top 200, Left 100 and piece dropped at Top
                                ' 150, Left 106 give 150 - 200 + 53 = 3 and 106 - 100 = 6, both
                                ' within 10. The piece snaps to Top 147, Left 100.
                                If triangle32_1.Top - ctrl.Top + 53 <= 10 And triangle32_1.Top - ctrl.Top + 53 >= -10 And triangle32_1.Left - ctrl.Left <= 10 And triangle32_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle32_1.Top = ctrl.Top - 53
                                        triangle32_1.Left = ctrl.Left
                                        triangle32_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle32_1.Top = triangle32_2.Top
                                        triangle32_1.Left = triangle32_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Both side neighbours are tested in this branch: the left one (d edge) here and the
            ' right one (g edge) next. A match on either side sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_1.Left - 30 = ctrl2.Left And triangle32_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour: exactly 30 pixels to the right at the same Top, with a g edge. Its
            ' number is stored in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle32_1.Left + 30 = ctrl3.Left And triangle32_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle32_1.Top = triangle32_2.Top
                                            triangle32_1.Left = triangle32_2.Left
                                            triangle32_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs once more before any form is opened for this placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_1.Top = ctrl4.Top And triangle32_1.Left = ctrl4.Left And ctrl4.Name <> "triangle32_1" Then
                                    triangle32_1.Enabled = True
                                    triangle32_1.Top = triangle32_2.Top
                                    triangle32_1.Left = triangle32_2.Left
                                    triangle32_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the above placement: the anchor's h number chiffre2h is paired with
            ' chiffre1b.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calcul3.chiffre1.Text = chiffre2h
                            calcul3.chiffre2.Text = chiffre1b
                        Else
                            calcul3.chiffre1.Text = chiffre1b
                            calcul3.chiffre2.Text = chiffre2h
                        End If
                        calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul3.chiffre1.Text = chiffre2h
                                calcul3.chiffre2.Text = chiffre1b
                            Else
                                calcul3.chiffre1.Text = chiffre1b
                                calcul3.chiffre2.Text = chiffre2h
                            End If
                            calcul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calcul3.chiffre1.Text = chiffre2h
                                    calcul3.chiffre2.Text = chiffre1b
                                Else
                                    calcul3.chiffre1.Text = chiffre1b
                                    calcul3.chiffre2.Text = chiffre2h
                                End If
                                calcul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second line depends on trd3, which either side neighbour above can set. The
                ' line pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calcul3.chiffre3.Text = chiffre3d
                                    calcul3.chiffre4.Text = chiffre1g
                                Else
                                    calcul3.chiffre3.Text = chiffre1g
                                    calcul3.chiffre4.Text = chiffre3d
                                End If
                                calcul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calcul3.chiffre5.Text = chiffre4h
                                calcul3.chiffre6.Text = chiffre1b
                            Else
                                calcul3.chiffre5.Text = chiffre1b
                                calcul3.chiffre6.Text = chiffre4h
                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then
                                    calcul3.chiffre5.Text = chiffre4h
                                    calcul3.chiffre6.Text = chiffre1b
                                Else
                                    calcul3.chiffre5.Text = chiffre1b
                                    calcul3.chiffre6.Text = chiffre4h
                                End If
                                calcul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calcul3.chiffre5.Text = chiffre4h
                                        calcul3.chiffre6.Text = chiffre1b
                                    Else
                                        calcul3.chiffre5.Text = chiffre1b
                                        calcul3.chiffre6.Text = chiffre4h
                                    End If
                                    calcul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                ' trh3 keeps the 0 it was given at the start of the handler, because no scan in
                ' this branch sets it. So this form's third line is filled with /.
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

                ' Multiplier labels follow the same rule as in the other two forms.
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

        ' Any snapped branch that gets this far counts as one more placed piece. compteur shows
        ' the new total; for example, 4 becomes 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor was found, the piece is still enabled and simply goes back to
        ' triangle32_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_1.Top = triangle32_2.Top
            triangle32_1.Left = triangle32_2.Left
        End If
    End Sub

End Class
