' Handles the mouse release of the draggable piece triangle60_4 on Panel1. A right click swaps it
' for triangle60_5, and a left release tries to snap it against a piece already laid down, which
' is any control named triangleN_M with Enabled = False. Three placements are tried in order: to
' the right of, to the left of, then below a placed piece, each later one only when the earlier
' ones matched nothing. After a snap, the other sides are checked against exact neighbours,
' through the shared fields couleur1/couleur for couleur_triangle and
' chiffre/chiffreg/chiffred/chiffreb for chiffrage; every rejection sends the piece back to
' triangle60_1's position. An accepted drop opens a calculseul form with one arithmetic pair per
' touching side, chosen by the shared operation value, and raises the placed-piece counter.
Imports System.Runtime.InteropServices
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece, so each drop re-runs the whole placement search
    ''' from scratch, with all match flags cleared below before any scan reads them.
    ''' </summary>
    Private Sub triangle60_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_4.MouseUpEvent
        ' Button 2 is the right button: the piece is hidden and triangle60_5 is shown and raised
        ' above the other controls in its place. The early exit skips placement, so a right click
        ' never snaps, opens a form or counts.
        If e.button = 2 Then
            triangle60_4.Visible = False
            triangle60_5.Visible = True
            triangle60_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any other non-right button keeps
        ' that flag but still runs the placement search below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each of the three placement attempts owns one trg/trd/trh triple. trgN records that the
        ' piece snapped, trdN and trhN record the two further matched sides. They must start at 0
        ' because the later attempts and the form rows are chosen purely from these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own three numbers, one per side; each is later paired with the number read
        ' from the neighbour touching that side. chiffre1g goes with a right-hand neighbour,
        ' chiffre1d with a left-hand one and chiffre1h with the piece above or below.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 5
        'LES CONTROLES COINCIDENTS
        For a = 1 To 61
            ' Step 2 gives the indices 1, 3 and 5 only, so the snap targets are the odd-suffixed
            ' pieces; this piece, with suffix 4, is never among them.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The name is matched by a linear pass over every control of Panel1, repeated for
                ' all 61 × 3 names, so the cost grows with both the name range and the number of
                ' controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces count, and only while the dropped piece sits higher
                        ' than socle1 by at least one triangle height. For example, with
                        ' socle1.Top = 500 and a height of 53, the piece's Top must be below 447.
                        If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 returns the
                            ' whole suffix: triangle12_3 gives "12_3", and couleur1 becomes
                            ' "coul12_3d".
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            ' couleur_triangle works from couleur1, and the test below reads its
                            ' outcome from couleur, so couleur1 must be set first on every call.
                            couleur_triangle()
                            ' Accepts a drop within 10 px, both ways, of the slot 30 px right of
                            ' the neighbour. Example: neighbour at Left 200, Top 100 gives a slot
                            ' at 230; a drop at 237, 95 gives offsets 7 and −5, so it snaps.
                            If triangle60_4.Top - ctrl.Top <= 10 And triangle60_4.Top - ctrl.Top >= -10 And triangle60_4.Left - (ctrl.Left + 30) <= 10 And triangle60_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur values 3 and 4 let a piece sit on this neighbour's
                                ' right; any other value inside the window rejects the drop
                                ' outright.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is built from the same suffix and letter as
                                    ' couleur1, so chiffrage looks up the same side whose colour
                                    ' was just accepted and leaves its number in chiffred.
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies exact coordinates, because the neighbour and
                                    ' overlap checks below test for equality, not within a window.
                                    triangle60_4.Top = ctrl.Top
                                    triangle60_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is what every
                                    ' scan tests for. It also makes the piece visible to the
                                    ' overlap scan, hence that scan's name exclusion.
                                    triangle60_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A drop next to a neighbour whose colour does not fit goes
                                    ' back to triangle60_1's position, and the handler stops
                                    ' before any form or count.
                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second side is checked only once the snap has fixed exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" side of the candidate is the one that faces this piece's
                                ' right edge.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                ' An exact match: the candidate must sit 30 px to the right on the
                                ' same row.
                                If (triangle60_4.Left + 30) = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 is accepted on this side; only other
                                    ' values reject.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        Call chiffrage()
                                        ' This number later fills the second form row, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Re-enabling is needed here because the snap above
                                        ' already disabled the piece. Without it the piece would
                                        ' stay marked as placed while sitting at triangle60_1's
                                        ' position.
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        triangle60_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Checks the piece directly above on the same column, using the same 53 px vertical step
        ' as the placement below a piece.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                couleur_triangle()
                                ' The candidate's Top must be exactly 53 px smaller at the same
                                ' Left. For example, this piece at 230, 153 matches a neighbour at
                                ' 230, 100.
                                If (triangle60_4.Top - 53) = ctrl3.Top And triangle60_4.Left = ctrl3.Left Then
                                    ' Only couleur 2 or 4 fits on this side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                        Call chiffrage()
                                        ' This number later fills the third form row, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        triangle60_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check walks the even suffixes 2, 4 and 6. A placed piece at exactly the same
        ' coordinates makes the drop invalid.
        For h = 1 To 61 'TOUS LES CONTROLES
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from colliding with itself: it is
                            ' even-suffixed and was disabled by the snap, so it matches its own
                            ' position.
                            If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle60_4" Then
                                ' The piece is freed and returned, and the handler ends without a
                                ' form or count even though a side had matched.
                                triangle60_4.Enabled = True
                                triangle60_4.Top = triangle60_1.Top
                                triangle60_4.Left = triangle60_1.Left
                                triangle60_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise for an accepted right-side snap: one row for the snapped side, and
        ' further rows only for matched neighbours.
        If trg1 = 1 Then
            ' A fresh calculseul form is created and shown for every accepted drop, and its fields
            ' are filled after Show.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' For addition, the neighbour's number comes first: chiffre2d + chiffre1g.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger value goes first, so the shown difference is not
                ' negative. For example, chiffre2d = 3 and chiffre1g = 7 show as 7 - 3. Equal
                ' values take the else branch, where the order makes no difference.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd lies in [0, 1), so Int(2 * Rnd() + 1) is 1
                ' or 2, choosing at random which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division, the larger value is put first too, so for example 2 and 8 read 8 :
                ' 2.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's number chiffre3g with this piece's
            ' chiffre1d, by the same four-way rule as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A side with no neighbour shows "/" in both operands and the result, and its result
            ' box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With only the snapped row left, there is nothing to total, so the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of every shown row gets the
            ' nombrechiffre count followed by " x"; rows shown as "/" keep their labels.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'LES CONTROLES COINCIDENTS
        If trg1 = 0 Then
            ' Second attempt, run only when no right-side snap happened: the piece is tried in the
            ' slot 30 px left of a placed odd-suffixed piece, under the same height limit above
            ' socle1.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                                ' For a left-side placement, the neighbour's "g" side is the one
                                ' consulted.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' The window is centred 30 px left of the neighbour: a neighbour
                                ' at 200, 100 accepts a drop from 160 to 180 in Left and from 90
                                ' to 110 in Top.
                                If triangle60_4.Top - ctrl.Top <= 10 And triangle60_4.Top - ctrl.Top >= -10 And triangle60_4.Left - (ctrl.Left - 30) <= 10 And triangle60_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any couleur from 1 to 4 fits this side; only other values
                                    ' reject.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_4.Top = ctrl.Top
                                        ' The exact snap here lets the following checks use
                                        ' equality at Left - 30 and Top - 53.
                                        triangle60_4.Left = ctrl.Left - 30
                                        triangle60_4.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the placement was on the left side;
                                        ' this handler does not read it again.
                                        gauche = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a further placed piece exactly 30 px to the left, whose "d" side must have
            ' couleur 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (triangle60_4.Left - 30) = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            Call chiffrage()
                                            ' This number later fills the second row of the form,
                                            ' paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same upper-neighbour rule as in the first attempt: exactly 53 px higher at the same
            ' Left, couleur 2 or 4, giving chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()
                                    If (triangle60_4.Top - 53) = ctrl3.Top And triangle60_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as before, needed again because this attempt snapped to new
            ' coordinates.
            For h = 1 To 61 'TOUS LES CONTROLES
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle60_4" Then
                                    triangle60_4.Enabled = True
                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    triangle60_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Same form layout as the first attempt, but the snapped row pairs chiffre2g with
            ' chiffre1d and the side row pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    ' For addition, the neighbour's value comes first; subtraction and division
                    ' below put the larger value first, and multiplication uses a random order.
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
                ' Filled only when the left-hand neighbour matched; otherwise the "/" block below
                ' fills this row.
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
                ' The upper neighbour's row is built exactly as in the first attempt's form.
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
                ' The placeholder rules match the first form: any unmatched side is shown as "/"
                ' and its result box is disabled.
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
                ' The multiplier labels are added only to the rows that hold real numbers.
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
        ' Third attempt, run only when neither side placement matched: the piece is tried directly
        ' below a placed odd-suffixed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                                ' Placing below a piece consults that piece's "b" side.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b"
                                couleur_triangle()
                                ' The window is centred 53 px below the neighbour at the same
                                ' Left. For example, a neighbour with Top 100 and a drop at Top
                                ' 160 gives 160 - 100 - 53 = 7, so it snaps to Top 153.
                                If triangle60_4.Top - ctrl.Top - 53 <= 10 And triangle60_4.Top - ctrl.Top - 53 >= -10 And triangle60_4.Left - ctrl.Left <= 10 And triangle60_4.Left - ctrl.Left >= -10 Then
                                    ' Only couleur 2 or 4 is accepted under a piece.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap moves the piece exactly one 53 px row below the
                                        ' neighbour.
                                        triangle60_4.Top = ctrl.Top + 53
                                        triangle60_4.Left = ctrl.Left
                                        triangle60_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap, a piece exactly 30 px to the left is checked through its "d" side,
            ' which must have couleur 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (triangle60_4.Left - 30) = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece exactly 30 px to the right is checked through its "g" side, accepting any
            ' couleur from 1 to 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If (triangle60_4.Left + 30) = ctrl3.Left And triangle60_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            Call chiffrage()
                                            ' Read into chiffre4g, which is paired with chiffre1d
                                            ' in the third form row.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs once more for the coordinates set by the below-placement.
            For h = 1 To 61 'TOUS LES CONTROLES
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle60_4" Then
                                    triangle60_4.Enabled = True
                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    triangle60_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The snapped row pairs the upper piece's chiffre2b with this piece's chiffre1h, the
            ' vertical side.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    ' For addition, the neighbour's value comes first; the other operators follow
                    ' the same ordering rules as the earlier forms.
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
                ' The second row pairs the left neighbour's chiffre3d with chiffre1g.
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
                ' The third row pairs the right neighbour's chiffre4g with chiffre1d.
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
                ' Any side without a neighbour is replaced by "/", and both empty sides disable
                ' the total as well.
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
                ' The multiplier labels again follow the matched rows only.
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
        ' Reached only when no snap was found at all: the piece returns to triangle60_1's position
        ' and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_4.Top = triangle60_1.Top
            triangle60_4.Left = triangle60_1.Left
        End If
        ' The three attempts exclude one another, so an accepted drop raises the counter by
        ' exactly one and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
