' Handles the release of the draggable piece triangle15_3 on Panel1. A right-button release swaps
' it for triangle15_4; any other release tries to snap it against a piece already laid on the
' board. Three placements are tried in turn: right of a laid piece, left of one, then above one,
' each only if the earlier ones found nothing. After a snap, the handler also looks for laid
' neighbours beside or below the new spot, and each accepted edge supplies an operand to a new
' calculseul form built from the shared operation code. A rejected or unmatched drop sends the
' piece back to triangle15_2's position, and an accepted one increments compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' couleur1 is set right before each couleur_triangle call and couleur is read after it.
    ''' Likewise chiffre is set before each chiffrage call and chiffreg, chiffred or chiffreh is
    ''' read after it, so the name field must always be assigned first. The flags, operands and loop
    ''' variables used here are not declared in this method, so they keep their values between calls
    ''' unless reset below.
    ''' </summary>
    Private Sub triangle15_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_3.MouseUpEvent
        ' Button 2 is the right button. The piece is swapped for triangle15_4 and brought to the
        ' front so it draws over the other pieces in the panel. No placement is attempted.
        If e.button = 2 Then
            Me.triangle15_3.Visible = False
            Me.triangle15_4.Visible = True
            triangle15_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. Any other button except 2 (for example the middle
        ' button, 4) leaves the flag as it was but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' There is one flag triple per placement attempt. The g flag means the piece snapped to an
        ' anchor, the d flag that a side neighbour matched, and the h flag that a neighbour below
        ' matched. They persist between calls, so they must be cleared before any check reads
        ' them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the values this piece contributes. chiffre1g is paired with a laid piece 30 px
        ' to its left, chiffre1d with one 30 px to its right, and chiffre1b with one 53 px below.
        ' The pairings hold in every branch when the calculation form is filled.
        chiffre1g = 4
        chiffre1d = 4
        chiffre1b = 5

        ' First attempt. Each name triangleA_B, with B in 2, 4 or 6, is found by walking every
        ' control in Panel1. That is 183 names in all, so the cost grows with the panel's control
        ' count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' A laid piece is one whose Enabled is False. The Top test keeps only
                        ' pieces whose top is more than triangle1_1's height above socle1's top
                        ' edge.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_4 yields coul7_4d. The d suffix selects the edge checked
                            ' for this side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts when the piece's top-left lies within 10 px on each
                            ' axis of the point 30 px right of the laid piece. Example: laid piece
                            ' at Left 200, Top 100 and drop at Left 236, Top 95 give offsets 6 and
                            ' -5, both inside the window.
                            If triangle15_3.Top - ctrl.Top <= 10 And triangle15_3.Top - ctrl.Top >= -10 And triangle15_3.Left - (ctrl.Left + 30) <= 10 And triangle15_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Color 4 is accepted on any edge. Otherwise a d edge needs 2, a g
                                ' edge 1 and an h edge 3, and every check in this method uses that
                                ' same pairing.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the anchor's exact Top and its Left plus 30.
                                    ' Disabling the piece marks it as laid, which is the test this
                                    ' method applies to other pieces.
                                    triangle15_3.Top = ctrl.Top
                                    triangle15_3.Left = ctrl.Left + 30
                                    triangle15_3.Enabled = False
                                    ' trg1 stays 1 while the later checks run. If one of them
                                    ' rejects through Exit Sub, the counter at the end is never
                                    ' reached.
                                    trg1 = 1
                                Else
                                    ' A near drop onto an incompatible edge rejects the whole
                                    ' move. The piece returns to triangle15_2's position and
                                    ' nothing else changes.
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once anchored, exact offsets replace the 10 px window. A laid piece exactly 30 px to the
        ' right on the same row must offer a g color of 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle15_3.Left + 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        ' Enabled is restored here because the snap above cleared
                                        ' it. Leaving it False would leave the piece marked as
                                        ' laid at its home position.
                                        triangle15_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The neighbour below is a laid piece exactly 53 px lower at the same Left. Its h color
        ' must be 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle15_3.Top + 53 = ctrl3.Top And triangle15_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        triangle15_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check on pieces with odd suffixes 1, 3 and 5. If any laid one other than this
        ' piece sits at exactly the same Top and Left, the drop is undone. The check runs even
        ' when nothing snapped, in which case the piece is still where it was dropped.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since its own
                            ' suffix 3 is in the scanned set.
                            If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.name <> "triangle15_3" Then
                                triangle15_3.Enabled = True
                                triangle15_3.Top = triangle15_2.Top
                                triangle15_3.Left = triangle15_2.Left
                                triangle15_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' One new calculseul form opens per accepted drop. Row one always holds the anchor's edge
        ' value against this piece's matching value; rows two and three are filled only when their
        ' flags are set.
        If trg1 = 1 Then
            ' Show comes before the fields are written, so the texts are filled on the form that
            ' is already visible.
            Dim calcul As New calculseul()
            calcul.Show()

            ' Operation 1 keeps the anchor value first. Operations 2 and 4 put the larger value
            ' first, and on a tie chiffre1g goes first through the Else branch. Operation 3 picks
            ' the order at random. Example: with chiffre2d at 3 and operation 2, 3 > 4 fails and
            ' the row reads 4 - 3.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. Randomize without an argument reseeds from the system
                ' timer.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row two pairs the right-hand neighbour's g value with chiffre1d, using the same
            ' ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the lower neighbour's h value with chiffre1b, again with the larger
            ' value first for subtraction and division.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If

            End If


            ' An unused row shows "/" in its operands and result, and its result box is disabled
            ' so it cannot be filled in.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are unused. It stays enabled whenever
            ' row two or row three is in use.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand in use gets a label made of the shared
            ' nombrechiffre followed by " x". Rows two and three get labels only if they were
            ' filled.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when no right-side snap happened. The same scan looks for a
        ' laid piece whose top-left is within 10 px of a point 30 px to its left, so this piece
        ' ends up left of the anchor and meets its g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a laid piece at Left 200 gives a target Left of 170. A
                                ' drop at Left 175 is 5 px off and still snaps.
                                If triangle15_3.Top - ctrl.Top <= 10 And triangle15_3.Top - ctrl.Top >= -10 And triangle15_3.Left - (ctrl.Left - 30) <= 10 And triangle15_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_3.Top = ctrl.Top
                                        triangle15_3.Left = ctrl.Left - 30
                                        triangle15_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is never reset in this
                                        ' method, so it stays 1 after any left-side snap.
                                        gauche = 1
                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor now 30 px to the right, the side check looks exactly 30 px to the
            ' left for a laid piece whose d color is 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_3.Left - 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour below is found exactly as in the first attempt, 53 px lower at the
            ' same Left.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle15_3.Top + 53 = ctrl3.Top And triangle15_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap test as before, now run on the position reached by the
            ' left-side snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.name <> "triangle15_3" Then
                                    triangle15_3.Enabled = True
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    triangle15_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The form is filled as in the first attempt, but row one pairs the anchor's g value
            ' with chiffre1d. Row two pairs the left neighbour's d value with chiffre1g.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' Row two uses chiffre3d from the left neighbour against chiffre1g, following the
                ' same operation rules.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Row three reuses chiffre4h from the check below, paired with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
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


                ' Unused rows are blanked and disabled here just as in the first attempt.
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


                ' The multiplier labels follow the same rule as in the first attempt, keyed on
                ' this branch's flags.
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

        ' Third attempt, reached only when neither side snap happened: the piece is matched above
        ' a laid piece. The window test amounts to Top being near ctrl.Top - 53. Example: a drop
        ' at Top 50 over a laid piece at Top 100 gives 50 - 100 + 53 = 3, inside the window.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle15_3.Top - ctrl.Top + 53 <= 10 And triangle15_3.Top - ctrl.Top + 53 >= -10 And triangle15_3.Left - ctrl.Left <= 10 And triangle15_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 px above the anchor
                                        ' at the same Left, which then lets the anchor's h value
                                        ' pair with chiffre1b.
                                        triangle15_3.Top = ctrl.Top - 53
                                        triangle15_3.Left = ctrl.Left
                                        triangle15_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours are checked on both sides here. A left match stores chiffre3d, a
            ' right match stores chiffre3g, and either one sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_3.Left - 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand check looks exactly 30 px to the right for a g color of 1 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle15_3.Left + 30 = ctrl3.Left And triangle15_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test runs again on the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.name <> "triangle15_3" Then
                                    triangle15_3.Enabled = True
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    triangle15_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Row one pairs the lower anchor's h value with chiffre1b. Row two pairs chiffre3d
            ' with chiffre1g under the same operation rules.
            If trg3 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = ":"
                End If

                If trd3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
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


                ' Row two is blanked when neither side check matched.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule as in the other attempts, keyed on
                ' this branch's flags.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' An accepted snap in any attempt adds one to compteurtriangle and shows it in compteur.
        ' Rejections leave earlier through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop near no laid piece returns to triangle15_2's position. It stays enabled and the
        ' counter is unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_3.Top = triangle15_2.Top
            triangle15_3.Left = triangle15_2.Left
        End If

    End Sub

End Class
