' Handles the release of the draggable piece triangle56_5 on Panel1. It tries to snap the piece
' beside or on top of a placed piece, checks that the touching edges carry accepted values, and
' opens a calculseul form with one arithmetic row per edge that touches another piece. Placed
' pieces are recognised by Enabled = False and by names of the form triangle<a>_<b>. For each
' candidate the handler writes a key into couleur1 or chiffre, calls couleur_triangle or
' chiffrage, and reads the answer back from the shared fields couleur, chiffred, chiffreg or
' chiffreh. Three placements are tried in order, each only if the earlier ones found no anchor:
' right of an anchor, left of it, and above it. A rejected edge or an occupied spot sends the
' piece back to the position of triangle56_2 and ends the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle56_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_5.MouseUpEvent
        ' Right click hides this control and brings triangle56_6 to the front. The handler leaves
        ' here, so the drop checks below do not run.
        If (e.button = 2) Then
            triangle56_5.Visible = False
            triangle56_6.Visible = True
            triangle56_6.BringToFront()
            Exit Sub
        End If

        ' Only this assignment depends on the left button. Every line below runs for any button but
        ' the right one.
        If (e.button = 1) Then _mouseDown = False
        ' The nine flags are not local, so values left over from an earlier drop would otherwise
        ' steer the placement branches, the form rows and the counter below. trg1, trg2 and trg3
        ' record which placement found an anchor. trd1 to trd3 record a second side neighbour.
        ' trh1 to trh3 record a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece's three edges. chiffre1g pairs with the anchor when the
        ' piece sits to its right. chiffre1d pairs with the anchor when the piece sits to its
        ' left. chiffre1b pairs with the anchor or neighbour directly below.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1b = 3
        ' First placement. The scan builds every name triangle<a>_<b> with a from 1 to 61 and b in
        ' 2, 4 and 6, so only even-numbered pieces can act as the anchor. Odd-numbered pieces are
        ' looked at only by the overlap check further down.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' The name is rebuilt on each pass because the matching below is done by comparing
                ' names, not by holding control references.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Every control on Panel1 is compared with the current name, so a name with no
                ' matching control simply finds nothing. The scan does not stop at the first
                ' match, so a later candidate sees the piece's position after an earlier snap.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Anchor candidates must be placed (Enabled = False) and have a Top
                        ' smaller than socle1.Top minus the height of triangle1_1. For example,
                        ' with socle1.Top 600 and a height of 53, only pieces with Top less than
                        ' 547 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight characters of "triangle" and
                            ' keeps the suffix. For example, "triangle12_4" gives "12_4", and
                            ' couleur1 becomes "coul12_4d". couleur_triangle is called with this
                            ' key in place, and couleur is read right after it returns.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap window: the drop counts when the piece is within 10 pixels,
                            ' either way, of the spot 30 pixels right of the anchor at the same
                            ' Top. For example, with the anchor at Left 200, Top 100 and a drop at
                            ' Left 236, Top 95, the differences are 236 - 230 = 6 and 95 - 100 =
                            ' -5. Both are inside the window, so the piece snaps to Left 230, Top
                            ' 100.
                            If (((triangle56_5.Top - ctrl.Top) <= 10) And ((triangle56_5.Top - ctrl.Top) >= -10)) And (((triangle56_5.Left - (ctrl.Left + 30)) <= 10) And ((triangle56_5.Left - (ctrl.Left + 30)) >= -10)) Then

                                ' For a piece on this side, the anchor's value must be 3 or 4. The
                                ' same key is copied into chiffre because chiffrage reads chiffre,
                                ' not couleur1.
                                If (couleur = 3) Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffrage returns its number through chiffred. The value is
                                    ' copied at once because the next chiffrage call overwrites
                                    ' that field.
                                    chiffre2d = chiffred
                                    ' The piece moves to the exact spot before any exact-position
                                    ' test below, since those tests compare coordinates with no
                                    ' tolerance.
                                    triangle56_5.Top = ctrl.Top
                                    triangle56_5.Left = ctrl.Left + 30
                                    ' Enabled = False marks the piece as placed, using the same
                                    ' convention the scans rely on to recognise placed pieces.
                                    triangle56_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong edge value sends the piece back to triangle56_2's
                                    ' position and ends the handler. No other placement is tried
                                    ' for this drop.
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side neighbour: a placed even-numbered piece exactly 30 pixels further right at
        ' the same Top. Unlike the anchor test, there is no tolerance and no height limit.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This time the neighbour's key ends in "g". Accepted values are 2
                                ' or 4, and its number is kept in chiffre3g for the second row.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The piece's Left is already the snapped value. For example, with
                                ' the piece at Left 230, only a placed piece at Left 260 and the
                                ' same Top matches.
                                If ((triangle56_5.Left + 30) = ctrl2.Left) And (triangle56_5.Top = ctrl2.Top) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On this rejection the piece is also re-enabled, which
                                        ' undoes the Enabled = False set by the snap. It is
                                        ' therefore not left marked as placed at its start
                                        ' position.
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        triangle56_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Neighbour below: a placed piece exactly 53 pixels lower at the same Left. For example, a
        ' piece at Top 100 matches a neighbour at Top 153.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If ((triangle56_5.Top + 53) = ctrl3.Top) And (triangle56_5.Left = ctrl3.Left) Then
                                    ' Any couleur from 1 to 4 is accepted here, so only a value
                                    ' outside that range rejects the drop.
                                    If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is shared with the other two placements, which
                                        ' store their lower neighbour's number in the same field.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        triangle56_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over odd-numbered names (b = 1, 3 and 5). If another placed odd piece
        ' holds exactly the same Top and Left, the spot is taken and the drop is undone. This runs
        ' even when no anchor was found; the piece then still sits at its raw drop position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out the piece itself. After the snap it is
                            ' disabled and sits at its own position, so it would always match.
                            If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                ' Enabled is set back to True before and after the move. The piece
                                ' therefore leaves this path unplaced, whether or not the snap had
                                ' disabled it.
                                triangle56_5.Enabled = True
                                triangle56_5.Top = triangle56_2.Top
                                triangle56_5.Left = triangle56_2.Left
                                triangle56_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The check form is built only when the first placement anchored. Each such drop creates a
        ' new calculseul instance; Timer2 is enabled and valide shows "1".
        If trg1 = 1 Then
            Dim verif1headue As New calculseul
            verif1headue.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign of each row. With 1 (addition), the anchor's number
            ' always comes first and chiffre1g second.
            If operation = 1 Then
                verif1headue.chiffre1.Text = chiffre2d
                verif1headue.chiffre2.Text = chiffre1g
                verif1headue.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value by > goes first. For example, chiffre2d 1 and
                ' chiffre1g 4 give chiffre1 "4" and chiffre2 "1".
                If (chiffre2d > chiffre1g) Then
                    verif1headue.chiffre1.Text = chiffre2d
                    verif1headue.chiffre2.Text = chiffre1g
                Else
                    verif1headue.chiffre1.Text = chiffre1g
                    verif1headue.chiffre2.Text = chiffre2d

                End If
                verif1headue.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives 2.4 and mul 2, which puts this piece's own
                ' number first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    verif1headue.chiffre1.Text = chiffre2d
                    verif1headue.chiffre2.Text = chiffre1g
                Else
                    verif1headue.chiffre1.Text = chiffre1g
                    verif1headue.chiffre2.Text = chiffre2d
                End If
                verif1headue.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If (chiffre2d > chiffre1g) Then
                    verif1headue.chiffre1.Text = chiffre2d
                    verif1headue.chiffre2.Text = chiffre1g
                Else
                    verif1headue.chiffre1.Text = chiffre1g
                    verif1headue.chiffre2.Text = chiffre2d
                End If
                verif1headue.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's chiffre3g with chiffre1d, using the
            ' same ordering rule for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    verif1headue.chiffre3.Text = chiffre3g
                    verif1headue.chiffre4.Text = chiffre1d
                    verif1headue.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If (chiffre3g > chiffre1d) Then
                        verif1headue.chiffre3.Text = chiffre3g
                        verif1headue.chiffre4.Text = chiffre1d
                    Else
                        verif1headue.chiffre3.Text = chiffre1d
                        verif1headue.chiffre4.Text = chiffre3g
                    End If
                    verif1headue.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        verif1headue.chiffre3.Text = chiffre3g
                        verif1headue.chiffre4.Text = chiffre1d
                    Else
                        verif1headue.chiffre3.Text = chiffre1d
                        verif1headue.chiffre4.Text = chiffre3g
                    End If
                    verif1headue.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If (chiffre3g > chiffre1d) Then
                        verif1headue.chiffre3.Text = chiffre3g
                        verif1headue.chiffre4.Text = chiffre1d
                    Else
                        verif1headue.chiffre3.Text = chiffre1d
                        verif1headue.chiffre4.Text = chiffre3g
                    End If
                    verif1headue.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    verif1headue.chiffre5.Text = chiffre4h
                    verif1headue.chiffre6.Text = chiffre1b
                    verif1headue.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If (chiffre4h > chiffre1b) Then
                        verif1headue.chiffre5.Text = chiffre4h
                        verif1headue.chiffre6.Text = chiffre1b
                    Else
                        verif1headue.chiffre5.Text = chiffre1b
                        verif1headue.chiffre6.Text = chiffre4h
                    End If
                    verif1headue.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        verif1headue.chiffre5.Text = chiffre4h
                        verif1headue.chiffre6.Text = chiffre1b
                    Else
                        verif1headue.chiffre5.Text = chiffre1b
                        verif1headue.chiffre6.Text = chiffre4h
                    End If
                    verif1headue.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If (chiffre4h > chiffre1b) Then
                        verif1headue.chiffre5.Text = chiffre4h
                        verif1headue.chiffre6.Text = chiffre1b
                    Else
                        verif1headue.chiffre5.Text = chiffre1b
                        verif1headue.chiffre6.Text = chiffre4h
                    End If
                    verif1headue.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is filled with "/" and its result box is disabled. Only rows
            ' that came from a real contact can be answered.
            If trd1 = 0 Then
                verif1headue.chiffre3.Text = "/"
                verif1headue.chiffre4.Text = "/"
                verif1headue.resultat2.Text = "/"
                verif1headue.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                verif1headue.chiffre5.Text = "/"
                verif1headue.chiffre6.Text = "/"
                verif1headue.resultat3.Text = "/"
                verif1headue.resultat3.Enabled = False
            End If

            ' The total box is disabled only when neither extra row exists, so a check with a
            ' single row has no total to fill.
            If trd1 = 0 And trh1 = 0 Then
                verif1headue.total.Text = "/"
                verif1headue.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each shown operand gets a prefix of nombrechiffre followed
            ' by " x". For example, nombrechiffre 3 gives "3 x". m1 and m2 are always set; m3 to
            ' m6 only for rows that exist.
            If chiffremultiple = 1 Then
                verif1headue.m1.Text = CStr(nombrechiffre) + " x"
                verif1headue.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    verif1headue.m3.Text = CStr(nombrechiffre) + " x"
                    verif1headue.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    verif1headue.m5.Text = CStr(nombrechiffre) + " x"
                    verif1headue.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If

        ' Second placement, tried only when the first found no anchor. The scan is the same, but
        ' the target spot is 30 pixels left of the anchor, and the anchor's "g" value must be 2 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' For example, with the anchor at Left 200, Top 100 and a drop at
                                ' Left 165, Top 108, the differences are 165 - 170 = -5 and 108 -
                                ' 100 = 8. Both are inside 10, so the piece snaps to Left 170, Top
                                ' 100.
                                If (((triangle56_5.Top - ctrl.Top) <= 10) And ((triangle56_5.Top - ctrl.Top) >= -10)) And (((triangle56_5.Left - (ctrl.Left - 30)) <= 10) And ((triangle56_5.Left - (ctrl.Left - 30)) >= -10)) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_5.Top = ctrl.Top
                                        triangle56_5.Left = ctrl.Left - 30
                                        triangle56_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here in this handler. It records that
                                        ' the piece was placed to the left of an anchor.
                                        gauche = 1
                                    Else
                                        ' As in the first placement, an unaccepted anchor value
                                        ' ends the handler without trying the third placement.
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Far neighbour on the left: a piece exactly 30 pixels left of the snapped piece. Its
            ' "d" value must be 3 or 4 and is kept in chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If ((triangle56_5.Left - 30) = ctrl2.Left) And (triangle56_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Neighbour below, with the same rule as in the first placement. trh2 records it.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If ((triangle56_5.Top + 53) = ctrl3.Top) And (triangle56_5.Left = ctrl3.Left) Then

                                        If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-position overlap check, now for the spot reached by the second
            ' placement.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                    triangle56_5.Enabled = True
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    triangle56_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second placement. Row one pairs chiffre2g with chiffre1d. Row two pairs
            ' chiffre3d with chiffre1g. Row three pairs chiffre4h with chiffre1b. The operation
            ' rules are the same as above.
            If trg2 = 1 Then
                Dim verif2headue As New calculseul
                verif2headue.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    verif2headue.chiffre1.Text = chiffre2g
                    verif2headue.chiffre2.Text = chiffre1d
                    verif2headue.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If (chiffre2g > chiffre1d) Then
                        verif2headue.chiffre1.Text = chiffre2g
                        verif2headue.chiffre2.Text = chiffre1d
                    Else
                        verif2headue.chiffre1.Text = chiffre1d
                        verif2headue.chiffre2.Text = chiffre2g
                    End If
                    verif2headue.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, as in the first form.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        verif2headue.chiffre1.Text = chiffre2g
                        verif2headue.chiffre2.Text = chiffre1d
                    Else
                        verif2headue.chiffre1.Text = chiffre1d
                        verif2headue.chiffre2.Text = chiffre2g
                    End If
                    verif2headue.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If (chiffre2g > chiffre1d) Then
                        verif2headue.chiffre1.Text = chiffre2g
                        verif2headue.chiffre2.Text = chiffre1d
                    Else
                        verif2headue.chiffre1.Text = chiffre1d
                        verif2headue.chiffre2.Text = chiffre2g
                    End If
                    verif2headue.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        verif2headue.chiffre3.Text = chiffre3d
                        verif2headue.chiffre4.Text = chiffre1g
                        verif2headue.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            verif2headue.chiffre3.Text = chiffre3d
                            verif2headue.chiffre4.Text = chiffre1g
                        Else
                            verif2headue.chiffre3.Text = chiffre1g
                            verif2headue.chiffre4.Text = chiffre3d
                        End If
                        verif2headue.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            verif2headue.chiffre3.Text = chiffre3d
                            verif2headue.chiffre4.Text = chiffre1g
                        Else
                            verif2headue.chiffre3.Text = chiffre1g
                            verif2headue.chiffre4.Text = chiffre3d
                        End If
                        verif2headue.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            verif2headue.chiffre3.Text = chiffre3d
                            verif2headue.chiffre4.Text = chiffre1g
                        Else
                            verif2headue.chiffre3.Text = chiffre1g
                            verif2headue.chiffre4.Text = chiffre3d
                        End If
                        verif2headue.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        verif2headue.chiffre5.Text = chiffre4h
                        verif2headue.chiffre6.Text = chiffre1b
                        verif2headue.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If (chiffre4h > chiffre1b) Then
                            verif2headue.chiffre5.Text = chiffre4h
                            verif2headue.chiffre6.Text = chiffre1b
                        Else
                            verif2headue.chiffre5.Text = chiffre1b
                            verif2headue.chiffre6.Text = chiffre4h
                        End If
                        verif2headue.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            verif2headue.chiffre5.Text = chiffre4h
                            verif2headue.chiffre6.Text = chiffre1b
                        Else
                            verif2headue.chiffre5.Text = chiffre1b
                            verif2headue.chiffre6.Text = chiffre4h
                        End If
                        verif2headue.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If (chiffre4h > chiffre1b) Then
                            verif2headue.chiffre5.Text = chiffre4h
                            verif2headue.chiffre6.Text = chiffre1b
                        Else
                            verif2headue.chiffre5.Text = chiffre1b
                            verif2headue.chiffre6.Text = chiffre4h
                        End If
                        verif2headue.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" exactly as in the first form.
                If trd2 = 0 Then
                    verif2headue.chiffre3.Text = "/"
                    verif2headue.chiffre4.Text = "/"
                    verif2headue.resultat2.Text = "/"
                    verif2headue.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    verif2headue.chiffre5.Text = "/"
                    verif2headue.chiffre6.Text = "/"
                    verif2headue.resultat3.Text = "/"
                    verif2headue.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    verif2headue.total.Text = "/"
                    verif2headue.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    verif2headue.m1.Text = CStr(nombrechiffre) + " x"
                    verif2headue.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        verif2headue.m3.Text = CStr(nombrechiffre) + " x"
                        verif2headue.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        verif2headue.m5.Text = CStr(nombrechiffre) + " x"
                        verif2headue.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' Third placement, tried only when neither side placement anchored. The piece goes on top
        ' of a placed piece, 53 pixels above it at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The vertical test adds 53 to the difference in Top. For example,
                                ' with the anchor at Top 300, Left 200 and a drop at Top 250, Left
                                ' 204, the differences are 250 - 300 + 53 = 3 and 204 - 200 = 4.
                                ' Both are within 10, so the piece snaps to Top 247, Left 200.
                                If ((triangle56_5.Top - ctrl.Top + 53) <= 10) And ((triangle56_5.Top - ctrl.Top + 53) >= -10) And ((triangle56_5.Left - ctrl.Left) <= 10) And ((triangle56_5.Left - ctrl.Left) >= -10) Then

                                    ' The anchor's "h" value is read, and any value from 1 to 4 is
                                    ' accepted. chiffre2h keeps the number.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle56_5.Top = ctrl.Top - 53
                                        triangle56_5.Left = ctrl.Left
                                        triangle56_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_5.Top = triangle56_2.Top
                                        triangle56_5.Left = triangle56_2.Left
                                        ' Unlike the rejections after a snap, this branch does not
                                        ' touch Enabled.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of the stacked piece. The first search looks 30 pixels to the left
            ' for a "d" value of 3 or 4 and stores it in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If ((triangle56_5.Left - 30) = ctrl2.Left) And (triangle56_5.Top = ctrl2.Top) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The second search looks 30 pixels to the right for a "g" value of 2 or 4 and stores
            ' it in chiffre3g. Both searches set trd3, so a contact on either side turns on the
            ' second row.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If ((triangle56_5.Left + 30) = ctrl3.Left) And (triangle56_5.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle56_5.Top = triangle56_2.Top
                                            triangle56_5.Left = triangle56_2.Left
                                            triangle56_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check, for the spot above the anchor.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_5.Top = ctrl4.Top And triangle56_5.Left = ctrl4.Left And ctrl4.Name <> "triangle56_5" Then
                                    triangle56_5.Enabled = True
                                    triangle56_5.Top = triangle56_2.Top
                                    triangle56_5.Left = triangle56_2.Left
                                    triangle56_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third placement. Row one pairs chiffre2h, the anchor below, with
            ' chiffre1b.
            If trg3 = 1 Then
                Dim verif3headue As New calculseul
                verif3headue.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    verif3headue.chiffre1.Text = chiffre2h
                    verif3headue.chiffre2.Text = chiffre1b
                    verif3headue.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If (chiffre2h > chiffre1b) Then
                        verif3headue.chiffre1.Text = chiffre2h
                        verif3headue.chiffre2.Text = chiffre1b
                    Else
                        verif3headue.chiffre1.Text = chiffre1b
                        verif3headue.chiffre2.Text = chiffre2h
                    End If
                    verif3headue.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        verif3headue.chiffre1.Text = chiffre2h
                        verif3headue.chiffre2.Text = chiffre1b
                    Else
                        verif3headue.chiffre1.Text = chiffre1b
                        verif3headue.chiffre2.Text = chiffre2h
                    End If
                    verif3headue.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If (chiffre2h > chiffre1b) Then
                        verif3headue.chiffre1.Text = chiffre2h
                        verif3headue.chiffre2.Text = chiffre1b
                    Else
                        verif3headue.chiffre1.Text = chiffre1b
                        verif3headue.chiffre2.Text = chiffre2h
                    End If
                    verif3headue.signe1.Text = ":"
                End If
                ' The second row is built from chiffre3d and chiffre1g, with the same ordering
                ' rules as the other forms.
                If trd3 = 1 Then
                    If operation = 1 Then
                        verif3headue.chiffre3.Text = chiffre3d
                        verif3headue.chiffre4.Text = chiffre1g
                        verif3headue.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            verif3headue.chiffre3.Text = chiffre3d
                            verif3headue.chiffre4.Text = chiffre1g
                        Else
                            verif3headue.chiffre3.Text = chiffre1g
                            verif3headue.chiffre4.Text = chiffre3d
                        End If
                        verif3headue.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            verif3headue.chiffre3.Text = chiffre3d
                            verif3headue.chiffre4.Text = chiffre1g
                        Else
                            verif3headue.chiffre3.Text = chiffre1g
                            verif3headue.chiffre4.Text = chiffre3d
                        End If
                        verif3headue.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            verif3headue.chiffre3.Text = chiffre3d
                            verif3headue.chiffre4.Text = chiffre1g
                        Else
                            verif3headue.chiffre3.Text = chiffre1g
                            verif3headue.chiffre4.Text = chiffre3d
                        End If
                        verif3headue.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        verif3headue.chiffre5.Text = chiffre4h
                        verif3headue.chiffre6.Text = chiffre1b
                        verif3headue.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If (chiffre4h > chiffre1b) Then
                            verif3headue.chiffre5.Text = chiffre4h
                            verif3headue.chiffre6.Text = chiffre1b
                        Else
                            verif3headue.chiffre5.Text = chiffre1b
                            verif3headue.chiffre6.Text = chiffre4h
                        End If
                        verif3headue.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            verif3headue.chiffre5.Text = chiffre4h
                            verif3headue.chiffre6.Text = chiffre1b
                        Else
                            verif3headue.chiffre5.Text = chiffre1b
                            verif3headue.chiffre6.Text = chiffre4h
                        End If
                        verif3headue.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If (chiffre4h > chiffre1b) Then
                            verif3headue.chiffre5.Text = chiffre4h
                            verif3headue.chiffre6.Text = chiffre1b
                        Else
                            verif3headue.chiffre5.Text = chiffre1b
                            verif3headue.chiffre6.Text = chiffre4h
                        End If
                        verif3headue.signe3.Text = ":"
                    End If
                End If
                ' Rows without a contact are blanked and disabled as before. Both extra rows
                ' missing also disables the total.
                If trd3 = 0 Then
                    verif3headue.chiffre3.Text = "/"
                    verif3headue.chiffre4.Text = "/"
                    verif3headue.resultat2.Text = "/"
                    verif3headue.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    verif3headue.chiffre5.Text = "/"
                    verif3headue.chiffre6.Text = "/"
                    verif3headue.resultat3.Text = "/"
                    verif3headue.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    verif3headue.total.Text = "/"
                    verif3headue.total.Enabled = False
                End If

                ' The nombrechiffre prefixes follow the same rule as in the other two forms.
                If chiffremultiple = 1 Then
                    verif3headue.m1.Text = CStr(nombrechiffre) + " x"
                    verif3headue.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        verif3headue.m3.Text = CStr(nombrechiffre) + " x"
                        verif3headue.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        verif3headue.m5.Text = CStr(nombrechiffre) + " x"
                        verif3headue.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' Any successful placement raises the shared counter compteurtriangle by one and shows it
        ' in compteur. A drop rejected earlier never reaches this line, because every rejection
        ' exits the handler.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no anchor from any placement, the piece returns to triangle56_2's spot, the same
        ' place every rejection uses.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_5.Top = triangle56_2.Top
            triangle56_5.Left = triangle56_2.Left
        End If

    End Sub

End Class
