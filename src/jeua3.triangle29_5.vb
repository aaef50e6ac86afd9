' Handles the release of a draggable triangle piece on Panel1. It tries to snap the piece beside
' or above a piece that is already placed, checks colour compatibility with each neighbour it then
' touches, rejects overlaps, and opens a calculseul form with one arithmetic pair per matching
' side. Placement is tried in a fixed order: 30 pixels right of an anchor, then 30 pixels left,
' then 53 pixels above. Each attempt sets its own trg flag plus trd/trh neighbour flags. Colours
' go through the shared Couleur1/couleur pair via couleur_triangle, and side values through
' chiffre and chiffrage, read back from chiffreg, chiffred or chiffreh.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Button code 2 hides this piece and brings triangle29_6 to the front in its place. The
    ''' placement checks below do not run for triangle29_5 afterwards.
    ''' </summary>
    Private Sub triangle29_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_5.MouseUpEvent
        ' Returning here leaves _mouseDown, the counter and every placement flag untouched, so the
        ' piece swap is the whole effect of this path.
        If e.button = 2 Then
            triangle29_5.Visible = False
            triangle29_6.Visible = True
            triangle29_6.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown; any code other than 1 or 2 falls through to the
        ' placement checks with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine shared flags are reset on every release so results from an earlier drop
        ' cannot leak in: trg1..trg3 record which placement attempt succeeded, and the trd/trh of
        ' that attempt record whether a second and third neighbour also matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values for this piece's three sides. Each result row pairs one of them
        ' with the touching side of a neighbour: chiffre1g with a piece to the left, chiffre1d
        ' with one to the right, chiffre1b with one below.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1b = 7
        ' This scans names triangle1_2 through triangle61_6, even suffixes only (3 x 61 = 183
        ' names), and walks all of Panel1's controls for each one. Because only even-suffix pieces
        ' act as anchors here, the odd-suffixed triangle29_5 can never match itself in this scan.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, because a successful snap
                        ' sets Enabled to False. The height test keeps as anchors only pieces
                        ' whose Top lies above socle1.Top minus one triangle height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight characters of "triangle", so
                            ' "triangle12_4" yields "12_4" and Couleur1 becomes "coul12_4d".
                            Couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels on both axes around the spot 30 pixels
                            ' right of the anchor. With an anchor at Top 200, Left 100, a drop at
                            ' Top 205, Left 128 gives differences 5 and -2, so it snaps to Top
                            ' 200, Left 130. The test reads the couleur left by the
                            ' couleur_triangle call just made for this anchor.
                            If triangle29_5.Top - ctrl.Top <= 10 And triangle29_5.Top - ctrl.Top >= -10 And triangle29_5.Left - (ctrl.Left + 30) <= 10 And triangle29_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts only couleur 3 or 4. Value 4 is also accepted
                                ' by the checks that want 1 and those that want 2, so it fits any
                                ' side.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour and
                                    ' overlap checks below use plain equality instead of a
                                    ' tolerance.
                                    triangle29_5.Top = ctrl.Top
                                    triangle29_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed for these scans, which
                                    ' is why the overlap check must exclude triangle29_5 by name.
                                    triangle29_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A nearby anchor of the wrong colour rejects the whole drop.
                                    ' The piece moves to triangle29_2's position and the handler
                                    ' ends before the counter or form code runs.
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second-neighbour check runs only after a snap, since it compares exact coordinates
        ' with the snapped position. No height limit applies to neighbours, unlike anchors.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Any disabled even-suffix piece can be a neighbour, wherever it sits
                            ' on the panel.
                            If ctrl2.Enabled = False Then
                                Couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This looks for an exact match with a placed piece 30 pixels to
                                ' the right at the same Top. That piece's "g" side must be colour
                                ' 1 or 4.
                                If triangle29_5.Left + 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then
                                    ' On a match, the neighbour's side value goes to chiffre3g and
                                    ' becomes the second result row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike a rejection before any snap, this one also
                                        ' restores Enabled, undoing the Enabled = False set when
                                        ' the piece snapped, so the piece can be dragged again.
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        triangle29_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour: a placed piece exactly 53 pixels lower at the same Left. Its "h" side
        ' must be colour 2 or 4, and its value goes to chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                Couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle29_5.Top + 53 = ctrl3.Top And triangle29_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        triangle29_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over odd-suffix names (1, 3, 5). Any placed one sitting at exactly the
        ' snapped Top and Left means the spot is taken, so the drop is rejected.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle29_5 is itself odd-suffixed
                            ' and, once snapped, is disabled at these very coordinates. Without
                            ' it, every successful snap would reject itself.
                            If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And ctrl4.Name <> "triangle29_5" Then
                                triangle29_5.Enabled = True
                                triangle29_5.Top = triangle29_2.Top
                                triangle29_5.Left = triangle29_2.Left
                                triangle29_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each accepted drop opens its own new calculseul window, and its labels are filled after
        ' Show.
        If trg1 = 1 Then
            Dim frm As New calculseul
            frm.Show()
            ' operation is a shared mode whose values 1 to 4 pick the sign "+", "-", "x" or ":".
            ' Any other value leaves row one's numbers and sign as the form provides them.
            If operation = 1 Then
                frm.chiffre1.Text = chiffre2d
                frm.chiffre2.Text = chiffre1g
                frm.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first, so the difference is never negative: chiffre2d 5
                ' and chiffre1g 3 show as 5 - 3. On a tie the else branch runs, giving the same
                ' numbers either way.
                If chiffre2d > chiffre1g Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication has no order rule, so the operands are swapped at random.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives 2.4, so mul is 2 and chiffre1g goes first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction: values 3 and 7 show as 7 :
                ' 3.
                If chiffre2d > chiffre1g Then
                    frm.chiffre1.Text = chiffre2d
                    frm.chiffre2.Text = chiffre1g
                Else
                    frm.chiffre1.Text = chiffre1g
                    frm.chiffre2.Text = chiffre2d
                End If
                frm.signe1.Text = ":"
            End If

            ' Row two pairs the right-hand neighbour's chiffre3g with this piece's chiffre1d,
            ' using the same per-operation ordering as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    frm.chiffre3.Text = chiffre3g
                    frm.chiffre4.Text = chiffre1d
                    frm.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm.chiffre3.Text = chiffre3g
                        frm.chiffre4.Text = chiffre1d
                    Else
                        frm.chiffre3.Text = chiffre1d
                        frm.chiffre4.Text = chiffre3g
                    End If
                    frm.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with this piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    frm.chiffre5.Text = chiffre4h
                    frm.chiffre6.Text = chiffre1b
                    frm.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                    Else
                        frm.chiffre5.Text = chiffre1b
                        frm.chiffre6.Text = chiffre4h
                    End If
                    frm.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour is filled with "/" and its answer box disabled, so
            ' only live rows can be answered.
            If trd1 = 0 Then
                frm.chiffre3.Text = "/"
                frm.chiffre4.Text = "/"
                frm.resultat2.Text = "/"
                frm.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                frm.chiffre5.Text = "/"
                frm.chiffre6.Text = "/"
                frm.resultat3.Text = "/"
                frm.resultat3.Enabled = False
            End If
            ' With only row one live there is nothing to add up, so the total box is blanked and
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                frm.total.Text = "/"
                frm.total.Enabled = False
            End If
            ' chiffremultiple and nombrechiffre are shared settings. When the flag is 1, the
            ' multiplier prefix goes on row one's m labels and on those of each live row only.
            If chiffremultiple = 1 Then
                frm.m1.Text = (nombrechiffre) & " x"
                frm.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    frm.m3.Text = (nombrechiffre) & " x"
                    frm.m4.Text = (nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    frm.m5.Text = (nombrechiffre) & " x"
                    frm.m6.Text = (nombrechiffre) & " x"
                End If
            End If
        End If
        ' Second attempt, run only when no right-of-anchor snap happened. The window is now
        ' centred 30 pixels left of an even-suffix anchor, whose "g" side must be colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                Couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Top 200, Left 100 targets Left 70. A drop
                                ' at Top 192, Left 79 gives differences 8 and 9, both within ±10,
                                ' so the piece snaps to Top 200, Left 70.
                                If triangle29_5.Top - ctrl.Top <= 10 And triangle29_5.Top - ctrl.Top >= -10 And triangle29_5.Left - (ctrl.Left - 30) <= 10 And triangle29_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_5.Top = ctrl.Top
                                        triangle29_5.Left = ctrl.Left - 30
                                        triangle29_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared field set only on this left-of-anchor
                                        ' path, and this handler does not reset it.
                                        gauche = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the second neighbour is sought exactly 30 pixels to
            ' the left. Its "d" side must be 3 or 4, and its value lands in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_5.Left - 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check matches the first attempt's and shares chiffre4h with it.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' This uses the same 53-pixel row step as the other vertical
                                    ' checks, compared exactly against the snapped Top.
                                    If triangle29_5.Top + 53 = ctrl3.Top And triangle29_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rule as above, run against this attempt's snapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And ctrl4.Name <> "triangle29_5" Then
                                    triangle29_5.Enabled = True
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    triangle29_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row pairings mirror the first attempt. The anchor's chiffre2g goes with this piece's
            ' chiffre1d, and the left neighbour's chiffre3d goes with chiffre1g.
            If trg2 = 1 Then
                Dim frm As New calculseul
                frm.Show()
                If operation = 1 Then
                    frm.chiffre1.Text = chiffre2g
                    frm.chiffre2.Text = chiffre1d
                    frm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        frm.chiffre1.Text = chiffre2g
                        frm.chiffre2.Text = chiffre1d
                    Else
                        frm.chiffre1.Text = chiffre1d
                        frm.chiffre2.Text = chiffre2g
                    End If
                    frm.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm.chiffre1.Text = chiffre2g
                        frm.chiffre2.Text = chiffre1d
                    Else
                        frm.chiffre1.Text = chiffre1d
                        frm.chiffre2.Text = chiffre2g
                    End If
                    frm.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm.chiffre1.Text = chiffre2g
                        frm.chiffre2.Text = chiffre1d
                    Else
                        frm.chiffre1.Text = chiffre1d
                        frm.chiffre2.Text = chiffre2g
                    End If
                    frm.signe1.Text = ":"
                End If

                ' Row two keeps the same ordering rules per operation: larger first for "-" and
                ' ":", a coin flip for "x".
                If trd2 = 1 Then
                    If operation = 1 Then
                        frm.chiffre3.Text = chiffre3d
                        frm.chiffre4.Text = chiffre1g
                        frm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = ":"
                    End If
                End If
                ' Row three is built exactly as in the first form, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                        frm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows the same rules as the first form, keyed on this attempt's trd2
                ' and trh2.
                If trd2 = 0 Then
                    frm.chiffre3.Text = "/"
                    frm.chiffre4.Text = "/"
                    frm.resultat2.Text = "/"
                    frm.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    frm.chiffre5.Text = "/"
                    frm.chiffre6.Text = "/"
                    frm.resultat3.Text = "/"
                    frm.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    frm.total.Text = "/"
                    frm.total.Enabled = False
                End If
                ' Multiplier labels follow the same live-row rule, using trd2 and trh2.
                If chiffremultiple = 1 Then
                    frm.m1.Text = (nombrechiffre) & " x"
                    frm.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        frm.m3.Text = (nombrechiffre) & " x"
                        frm.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        frm.m5.Text = (nombrechiffre) & " x"
                        frm.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when both side snaps failed. The piece is tried directly above
        ' an even-suffix anchor, whose "h" side must be colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                Couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 centres the window one row above the anchor. With an
                                ' anchor at Top 300, Left 100, a drop at Top 250, Left 104 gives
                                ' 250 - 300 + 53 = 3 and 4, so the piece snaps to Top 247, Left
                                ' 100.
                                If triangle29_5.Top - ctrl.Top + 53 <= 10 And triangle29_5.Top - ctrl.Top + 53 >= -10 And triangle29_5.Left - ctrl.Left <= 10 And triangle29_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle29_5.Top = ctrl.Top - 53
                                        triangle29_5.Left = ctrl.Left
                                        triangle29_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After an above-anchor snap, side neighbours are checked instead of a lower one,
            ' starting 30 pixels to the left on that piece's "d" side (3 or 4).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' As in the second attempt, a left neighbour's value goes to
                                    ' chiffre3d.
                                    If triangle29_5.Left - 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next it checks 30 pixels to the right on that piece's "g" side (1 or 4). Both side
            ' matches set the same trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle29_5.Left + 30 = ctrl3.Left And triangle29_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap rule again, for the above-anchor position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And ctrl4.Name <> "triangle29_5" Then
                                    triangle29_5.Enabled = True
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    triangle29_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the anchor's chiffre2h with this piece's chiffre1b, since the anchor
            ' lies below. Row two pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim frm As New calculseul
                frm.Show()
                If operation = 1 Then
                    frm.chiffre1.Text = chiffre2h
                    frm.chiffre2.Text = chiffre1b
                    frm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        frm.chiffre1.Text = chiffre2h
                        frm.chiffre2.Text = chiffre1b
                    Else
                        frm.chiffre1.Text = chiffre1b
                        frm.chiffre2.Text = chiffre2h
                    End If
                    frm.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm.chiffre1.Text = chiffre2h
                        frm.chiffre2.Text = chiffre1b
                    Else
                        frm.chiffre1.Text = chiffre1b
                        frm.chiffre2.Text = chiffre2h
                    End If
                    frm.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        frm.chiffre1.Text = chiffre2h
                        frm.chiffre2.Text = chiffre1b
                    Else
                        frm.chiffre1.Text = chiffre1b
                        frm.chiffre2.Text = chiffre2h
                    End If
                    frm.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        frm.chiffre3.Text = chiffre3d
                        frm.chiffre4.Text = chiffre1g
                        frm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm.chiffre3.Text = chiffre3d
                            frm.chiffre4.Text = chiffre1g
                        Else
                            frm.chiffre3.Text = chiffre1g
                            frm.chiffre4.Text = chiffre3d
                        End If
                        frm.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        frm.chiffre5.Text = chiffre4h
                        frm.chiffre6.Text = chiffre1b
                        frm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            frm.chiffre5.Text = chiffre4h
                            frm.chiffre6.Text = chiffre1b
                        Else
                            frm.chiffre5.Text = chiffre1b
                            frm.chiffre6.Text = chiffre4h
                        End If
                        frm.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows trd3 and trh3, in the same way as the other two forms.
                If trd3 = 0 Then
                    frm.chiffre3.Text = "/"
                    frm.chiffre4.Text = "/"
                    frm.resultat2.Text = "/"
                    frm.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    frm.chiffre5.Text = "/"
                    frm.chiffre6.Text = "/"
                    frm.resultat3.Text = "/"
                    frm.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    frm.total.Text = "/"
                    frm.total.Enabled = False
                End If
                ' Multiplier labels follow the live-row rule for this attempt.
                If chiffremultiple = 1 Then
                    frm.m1.Text = (nombrechiffre) & " x"
                    frm.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        frm.m3.Text = (nombrechiffre) & " x"
                        frm.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        frm.m5.Text = (nombrechiffre) & " x"
                        frm.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' The counter grows only on a successful snap. Every rejection path has already left
        ' through Exit Sub, so compteur shows the number of accepted drops.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


        ' With no snap at all, for example a drop far from any placed anchor, the piece is sent to
        ' triangle29_2's position. Enabled is left alone because nothing in this handler disabled
        ' it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_5.Top = triangle29_2.Top
            triangle29_5.Left = triangle29_2.Left
        End If

    End Sub

End Class
