' Handles the release of the draggable triangle53_3 piece on Panel1. A right click swaps it for
' triangle53_4. Any other release tries to snap the piece next to a piece already placed, and if
' every touching edge passes its colour test, opens a calculseul window with the sums to solve.
' Three placements are tried in order: right of a placed piece (trg1), left of it (trg2), then
' above it (trg3), each later one only when the earlier ones found no anchor. Colour and number
' lookups go through couleur_triangle() and chiffrage(), using the shared fields couleur1/couleur
' and chiffre/chiffred/chiffreg/chiffreh. A failed colour test or an overlap sends the piece back
' to triangle53_2's position and ends the handler; a successful placement adds one to
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle53_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_3.MouseUpEvent
        ' At most one of these windows is created per call, because mode 2 needs trg1 = 0 and mode
        ' 3 needs both trg1 and trg2 at 0.
        Dim calc1 As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' Button 2 swaps this piece for triangle53_4 wherever that control already stands and
        ' skips all placement logic; the handler does not move triangle53_4.
        If e.button = 2 Then

            triangle53_3.Visible = False
            triangle53_4.Visible = True

            ' Keeps triangle53_4 drawn above any panel controls it overlaps.
            triangle53_4.BringToFront()
            Exit Sub


        End If

        ' Only a left release clears _mouseDown; other buttons fall through to the placement logic
        ' with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values between calls
        ' and must be reset on every release. trgN marks that mode N found an anchor, trdN that a
        ' horizontal neighbour on the other side matched, and trhN that a piece below matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers this piece brings on its g, d and b edges. Each is paired with the
        ' number read from the touching edge of a neighbour; for example, in mode 1, chiffre1g = 4
        ' meets the anchor's d-side number.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 1

        ' Mode 1 looks for a placed anchor so that this piece sits 30 pixels to its right. Only
        ' names with an even suffix (2, 4, 6) for indices 1 to 61 are tried, and each name scans
        ' the whole of Panel1.Controls, so there are 183 passes over the control list.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Builds names such as triangle12_4. Controls with no matching name are skipped
                ' without error.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a piece as already placed. The Top test keeps only pieces
                        ' lying higher than socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so
                            ' triangle12_4 gives "12_4" and couleur1 becomes "coul12_4d", the name
                            ' of that piece's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur_triangle() is what
                            ' supplies the colour code for the name in couleur1. It runs for every
                            ' placed candidate, even ones that fail the distance test.
                            couleur_triangle()
                            ' Snap window: both offsets from the target point (ctrl.Top, ctrl.Left
                            ' + 30) must lie in -10..10. Example: anchor at Left 200, Top 100 and
                            ' a drop at Left 236, Top 95 give offsets 6 and -5, so the piece snaps
                            ' to Left 230, Top 100.
                            If triangle53_3.Top - ctrl.Top <= 10 And triangle53_3.Top - ctrl.Top >= -10 And triangle53_3.Left - (ctrl.Left + 30) <= 10 And triangle53_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 on the anchor's d side accept a piece to its
                                ' right; any other code rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is relied on to fill chiffred from the name in
                                    ' chiffre. The value becomes the anchor's operand, paired with
                                    ' chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to an exact grid point is what lets the neighbour
                                    ' and overlap scans below compare positions with plain
                                    ' equality.
                                    triangle53_3.Top = ctrl.Top
                                    triangle53_3.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state the
                                    ' scans test on other pieces.
                                    triangle53_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The piece was not disabled on this path, so it is only moved
                                    ' back. No window opens and the counter does not change.
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Right-hand neighbour: a placed piece exactly 30 pixels to the right at the same Top. Its
        ' g side must carry code 1 to 4.
        If trg1 = 1 Then

        For c = 1 To 61
            For d = 2 To 6 Step 2
                triangle2 = "triangle" & c & "_" & d
                For Each ctrl2 In Panel1.Controls
                    If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            ' There is no tolerance here; the match relies on both pieces sitting
                            ' on snapped positions.
                            If triangle53_3.Left + 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre3g is paired with chiffre1d on the second line of the
                                    ' calculation.
                                    chiffre3g = chiffreg
                                    trd1 = 1

                                Else
                                    ' The snap has already disabled this piece, so rejecting it
                                    ' here also re-enables it so it can be dragged again.
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        End If


        ' Piece below: a placed piece whose Top is exactly 53 pixels lower at the same Left. Only
        ' codes 3 and 4 on its h side are accepted.
        If trg1 = 1 Then

            For f = 1 To 61
            For g = 2 To 6 Step 2
                triangle3 = "triangle" & f & "_" & g
                For Each ctrl3 In Panel1.Controls
                    If ctrl3.Name = triangle3 Then
                        If ctrl3.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                            couleur_triangle()
                            If triangle53_3.Top + 53 = ctrl3.Top And triangle53_3.Left = ctrl3.Left Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                    chiffrage()
                                    ' chiffre4h is paired with chiffre1b on the third line.
                                    chiffre4h = chiffreh
                                    trh1 = 1

                                Else
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        End If

        ' Overlap check over odd-suffix names (1, 3, 5): if another placed piece already sits at
        ' exactly this position, the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle53_3 itself, which has an odd suffix
                            ' and has just been disabled by the snap.
                            If (triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left) And Not ctrl4.Name = "triangle53_3" Then
                                ' Undoing the snap: the piece is made draggable again, moved back
                                ' and the handler ends before any window opens.
                                triangle53_3.Enabled = True
                                triangle53_3.Top = triangle53_2.Top
                                triangle53_3.Left = triangle53_2.Left
                                triangle53_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reaching this point means every check passed, since each rejection above has already
        ' left through Exit Sub.
        If trg1 = 1 Then
            calc1 = New calculseul
            calc1.Show()
            ' operation selects the exercise: 1 is addition with the anchor's number first, 2 is
            ' subtraction, 3 is multiplication in random order and 4 is division.
            If operation = 1 Then

                ' Numeric values are placed straight into Text properties.
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' The larger operand goes first. Example: chiffre2d = 2 against chiffre1g = 4
                ' shows 4 - 2; equal values take the Else branch, which reads the same.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g

                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d

                End If
                calc1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer and Rnd is in [0, 1), so Int(2 * Rnd + 1) is 1
                ' or 2 with even odds. Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g

                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d

                End If
                calc1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g

                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d

                End If
                calc1.signe1.Text = ":"

            End If

            ' The second line is filled only when the right-hand neighbour matched, pairing its
            ' g-side number with chiffre1d under the same ordering rules as the first line.
            If trd1 = 1 Then
                If operation = 1 Then

                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d

                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each multiplication line draws its own mul, so the three lines can be
                    ' ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d

                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d

                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g

                    End If
                    calc1.signe2.Text = ":"

                End If

            End If
            ' The third line uses the piece below, setting chiffre4h against chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    calc1.chiffre5.Text = chiffre4h
                    calc1.chiffre6.Text = chiffre1b
                    calc1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b

                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h

                    End If
                    calc1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b

                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h

                    End If
                    calc1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = chiffre4h
                        calc1.chiffre6.Text = chiffre1b

                    Else
                        calc1.chiffre5.Text = chiffre1b
                        calc1.chiffre6.Text = chiffre4h

                    End If
                    calc1.signe3.Text = ":"

                End If

            End If

            ' Lines with no neighbour show "/" in both operands and the answer box, and that
            ' answer box is disabled.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra lines are empty, that is, when the piece
            ' touches its anchor alone.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand label gets nombrechiffre followed by
            ' " x"; nombrechiffre 3 shows "3 x". The m3-m6 labels of inactive lines are left
            ' untouched.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Mode 2 runs only when no anchor was found for mode 1. Here this piece sits 30 pixels to
        ' the left of a placed piece, so the target point is ctrl.Left - 30 and the anchor's g
        ' side is tested.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 300 and a drop at Left 262 give 262 -
                                ' 270 = -8, inside the window, and the piece snaps to Left 270.
                                If triangle53_3.Top - ctrl.Top <= 10 And triangle53_3.Top - ctrl.Top >= -10 And triangle53_3.Left - (ctrl.Left - 30) <= 10 And triangle53_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any code from 1 to 4 on the anchor's g side is accepted,
                                    ' which is wider than the 1-or-4 rule for d sides.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the anchor's operand in this mode, paired
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle53_3.Top = ctrl.Top
                                        triangle53_3.Left = ctrl.Left - 30
                                        triangle53_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The other horizontal neighbour now lies 30 pixels to the left. Its d side must be 1
            ' or 4, and its number goes to chiffre3d to pair with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_3.Left - 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece below uses the same exact 53-pixel rule and h-side codes 3 or 4 as in mode
            ' 1, filling chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle53_3.Top + 53 = ctrl3.Top And triangle53_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap undo as in mode 1, run after the snap so positions compare exactly.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left) And Not ctrl4.Name = "triangle53_3" Then
                                    triangle53_3.Enabled = True
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 2 window: this mirrors mode 1 with the sides swapped, chiffre2g against
            ' chiffre1d and chiffre3d against chiffre1g.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()

                If operation = 1 Then

                    ' Example for operation 2: chiffre2g = 6 shows 6 - 1, since chiffre1d is 1.
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d

                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g

                    End If
                    calc2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d

                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g

                    End If
                    calc2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d

                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"

                End If

                ' The second line is filled only when the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g

                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g

                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g

                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d

                        End If
                        calc2.signe2.Text = ":"

                    End If

                End If
                ' The third line is filled only when a piece lies 53 pixels below.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b

                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h

                        End If
                        calc2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b

                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h

                        End If
                        calc2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b

                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h

                        End If
                        calc2.signe3.Text = ":"

                    End If

                End If

                ' Missing lines show "/" and lose their answer boxes, as in mode 1.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If

                ' The total box is disabled only when the piece touches its anchor alone.
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                ' Operand prefixes are set for the active lines only.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Mode 3 runs only when neither side placement found an anchor. This piece goes 53 pixels
        ' above a placed piece, whose h side must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window means this Top lies within 10 of ctrl.Top - 53 and
                                ' this Left within 10 of ctrl.Left. Example: anchor Top 300 and a
                                ' drop at Top 240 give 240 - 300 + 53 = -7, so the piece snaps to
                                ' Top 247.
                                If triangle53_3.Top - ctrl.Top + 53 <= 10 And triangle53_3.Top - ctrl.Top + 53 >= -10 And triangle53_3.Left - ctrl.Left <= 10 And triangle53_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the anchor's operand here, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle53_3.Top = ctrl.Top - 53
                                        triangle53_3.Left = ctrl.Left
                                        triangle53_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle53_3.Top = triangle53_2.Top
                                        triangle53_3.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left neighbour at Left - 30 must have d side 1 or 4; it fills chiffre3d and sets
            ' trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_3.Left - 30 = ctrl2.Left And triangle53_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour at Left + 30 must have g side 1 to 4; it fills chiffre3g and
            ' sets the same trd3 flag.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle53_3.Left + 30 = ctrl3.Left And triangle53_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle53_3.Top = triangle53_2.Top
                                            triangle53_3.Left = triangle53_2.Left
                                            triangle53_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap undo once more, after the upward snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle53_3.Top = ctrl4.Top And triangle53_3.Left = ctrl4.Left) And Not ctrl4.Name = "triangle53_3" Then
                                    triangle53_3.Enabled = True
                                    triangle53_3.Top = triangle53_2.Top
                                    triangle53_3.Left = triangle53_2.Left
                                    triangle53_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 3 window: the first line pairs the anchor's chiffre2h with chiffre1b.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()

                If operation = 1 Then

                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b

                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h

                    End If
                    calc3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random operand order per line, as in the other modes.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b

                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h

                    End If
                    calc3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b

                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h

                    End If
                    calc3.signe1.Text = ":"

                End If

                ' The second line is built from chiffre3d and chiffre1g whenever trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g

                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g

                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g

                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d

                        End If
                        calc3.signe2.Text = ":"

                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then

                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b

                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h

                        End If
                        calc3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b

                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h

                        End If
                        calc3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b

                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h

                        End If
                        calc3.signe3.Text = ":"

                    End If

                End If

                ' Missing lines are blanked with "/" and disabled, as in the other modes.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If

                ' The total box is disabled when no extra line is active.
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                ' Operand prefixes again only for the active lines.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' A placement counts once whichever mode succeeded. Getting here means no check rejected
        ' the drop, and compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No mode found an anchor within 10 pixels. The piece was never disabled on this path, so
        ' it is only sent back to triangle53_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle53_3.Top = triangle53_2.Top
            triangle53_3.Left = triangle53_2.Left
        End If

    End Sub

End Class
