' Handles the release of a dragged triangular piece on a board panel. When the piece lands within
' 10 pixels of a slot beside an already placed piece, it snaps there, its edges are checked
' against the neighbours found, and a calculseul form opens with one arithmetic row per matched
' edge. Three placements are tried in order: the anchor piece lies to the left, to the right, or
' below. Each later placement runs only if the earlier ones found no anchor. couleur_triangle and
' chiffrage work through shared variables: couleur1 or chiffre is set, the routine is called, and
' couleur or chiffred, chiffreg or chiffreh is read back. A rejected drop sends the piece to
' triangle50_2's position, and an accepted one disables it and raises compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle50_5. All the flags, edge values and names it uses
    ''' are kept outside this method, so each release overwrites what the previous one left in them.
    ''' couleur_triangle and chiffrage also read and write them.
    ''' </summary>
    Private Sub triangle50_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_5.MouseUpEvent
        ' Right button 2 swaps this piece for triangle50_6 at its own position and brings that one
        ' to the front. The fit checks below do not run for triangle50_5.
        If e.button = 2 Then
            triangle50_5.Visible = False
            triangle50_6.Visible = True
            triangle50_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any other button except 2 still
        ' runs every fit check below but leaves that flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 mark an accepted anchor in placement 1, 2 or 3. trd* marks a matched
        ' side neighbour and trh* a matched piece below. All nine go back to 0 on each release, so
        ' an earlier drop cannot add rows to the form built now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values, set fresh on each release. chiffre1g is always
        ' paired with whatever sits to the left of the piece, chiffre1d with whatever sits to the
        ' right, and chiffre1b with whatever sits below it.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1b = 2
        ' The anchor search for placement 1 walks every name from triangle1_2 to triangle61_6
        ' whose second number is even, and looks each one up by name with a full pass over
        ' Panel1.Controls. That makes 61 × 3 = 183 passes. Only even-numbered pieces act as
        ' anchors; odd-numbered ones are checked later, and only for overlap.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed, which the code marks as disabled. Its
                        ' Top must also be above socle1.Top minus triangle1_1.Height. For example,
                        ' with socle1.Top 500 and a height of 53, only anchors whose Top is under
                        ' 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 "coul12_4d". The length 12 is longer
                            ' than any suffix built here, so the whole suffix is kept.
                            ' couleur_triangle is then called, and couleur is read in the tests
                            ' that follow.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted when the piece's Top is within 10 pixels of the
                            ' anchor's Top and its Left is within 10 pixels of the anchor's Left
                            ' plus 30. For example, an anchor at Left 100, Top 200 and a piece at
                            ' Left 138, Top 195 give differences of 8 and -5, both in range.
                            If triangle50_5.Top - ctrl.Top <= 10 And triangle50_5.Top - ctrl.Top >= -10 And triangle50_5.Left - (ctrl.Left + 30) <= 10 And triangle50_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 on the anchor's "d" edge lets the piece fit.
                                ' Any other value sends it to triangle50_2's position and leaves
                                ' at once, before any neighbour check, overlap check or form.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name just put in chiffre and leaves its
                                    ' value in chiffred. That value is kept as chiffre2d for row 1
                                    ' of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the neighbour tests below
                                    ' match, because they use exact equality with no tolerance.
                                    ' Disabling marks the piece as placed, which is the same state
                                    ' the scans require of other pieces.
                                    triangle50_5.Top = ctrl.Top
                                    triangle50_5.Left = ctrl.Left + 30
                                    triangle50_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Placement 1, right neighbour. A placed piece exactly 30 pixels to the right at the same
        ' Top has its "g" edge read. couleur 1 or 4 accepts it and stores its value in chiffre3g;
        ' any other value undoes the drop. Unlike the anchor scan, this check has no tolerance and
        ' no socle1 height limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle50_5.Left + 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing the drop here must also set Enabled back to
                                        ' True, because the snap above disabled the piece. The
                                        ' anchor-reject branch does not need this, since at that
                                        ' point the piece had not been disabled yet.
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        triangle50_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Placement 1, piece below. A placed piece at the same Left and exactly 53 pixels lower
        ' has its "h" edge read. Every couleur from 1 to 4 accepts and stores the value in
        ' chiffre4h, so only a couleur outside 1 to 4 undoes the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle50_5.Top + 53 = ctrl3.Top And triangle50_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        triangle50_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check. Any placed odd-numbered piece (second number 1, 3 or 5) at exactly the
        ' same Top and Left rejects the drop. The name test leaves out triangle50_5 itself: once
        ' snapped, it is disabled at that very spot and would otherwise match. This check runs
        ' even when no anchor was found, and then it tests the raw drop position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                triangle50_5.Enabled = True
                                triangle50_5.Top = triangle50_2.Top
                                triangle50_5.Left = triangle50_2.Left
                                triangle50_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise form is built only when an anchor was accepted. calculseul is shown first
        ' and its labels are filled in afterwards. Each row sets a neighbour's edge value against
        ' this piece's facing edge value, starting with chiffre2d against chiffre1g in row 1.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Addition
            ' keeps a fixed order. Any other value of operation leaves the row's labels as the
            ' form already had them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction writes the larger value first. For example, chiffre2d 3 and
                ' chiffre1g 6 fail the test, so the row reads 6 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument seeds from the system timer. Rnd returns a value from
                ' 0 up to but not including 1, so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with equal odds. For example, Rnd 0.7 gives 2.4, so mul is 2 and chiffre1g is
                ' written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. For example, values 2
                ' and 8 give 8 : 2 whichever side each came from.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour matched. It pairs that neighbour's
            ' chiffre3g with this piece's chiffre1d, under the same per-operation ordering as row
            ' 1.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the lower neighbour's chiffre4h with this piece's chiffre1b, again with
            ' the same ordering rules.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no matched neighbour shows "/" in both operands and in its result box.
            ' The result box is also disabled, so nothing can be typed there for that row.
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
            ' total is blanked and disabled only when rows 2 and 3 are both empty, that is, when
            ' the exercise has a single row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". For example, nombrechiffre 10 puts "10 x" in m1 and m2. Rows 2 and
            ' 3 get this text only when their neighbour matched, so "/" rows keep their m labels
            ' unchanged.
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
        ' Placement 2 runs only when placement 1 found no anchor. It mirrors placement 1: the
        ' anchor lies 30 pixels to the right of the drop spot, so the test uses ctrl.Left - 30 and
        ' reads the anchor's "g" edge, accepting couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, an anchor at Left 200 and a piece dropped at Left
                                ' 163 give 163 - 170 = -7. That is inside the 10-pixel window, so
                                ' the piece snaps to Left 170.
                                If triangle50_5.Top - ctrl.Top <= 10 And triangle50_5.Top - ctrl.Top >= -10 And triangle50_5.Left - (ctrl.Left - 30) <= 10 And triangle50_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_5.Top = ctrl.Top
                                        triangle50_5.Left = ctrl.Left - 30
                                        triangle50_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on a placement-2 anchor. This
                                        ' method neither reads it nor resets it.
                                        gauche = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the side neighbour is looked for exactly 30 pixels to
            ' the left. Its "d" edge must have couleur 3 or 4, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_5.Left - 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece-below check matches placement 1's and writes the same chiffre4h. It sets
            ' trh2, so only placement 2's form reads the result.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle50_5.Top + 53 = ctrl3.Top And triangle50_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated because the placement-2 snap may have moved the piece
            ' onto a spot already held by a placed odd-numbered piece. The earlier test only saw
            ' the raw drop position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                    triangle50_5.Enabled = True
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    triangle50_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In placement 2's form, row 1 pairs the anchor's chiffre2g with chiffre1d, and row 2
            ' pairs the left neighbour's chiffre3d with chiffre1g. In each row, the neighbour's
            ' value meets the value of this piece's facing edge.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' These blanking and disabling rules are the same as in placement 1, keyed on trd2
                ' and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The m labels follow the same rule as placement 1, applied only to rows that
                ' placement 2 filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Placement 3 runs only when neither side placement found an anchor. Here the anchor lies
        ' below the piece. The drop is accepted when the piece's Top is within 10 pixels of the
        ' anchor's Top minus 53 and its Left is within 10 pixels of the anchor's Left. Every
        ' couleur from 1 to 4 on the anchor's "h" edge accepts.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, an anchor at Top 300 and a piece at Top 250 give
                                ' 250 - 300 + 53 = 3, which is in range, so the piece snaps to Top
                                ' 247.
                                If triangle50_5.Top - ctrl.Top + 53 <= 10 And triangle50_5.Top - ctrl.Top + 53 >= -10 And triangle50_5.Left - ctrl.Left <= 10 And triangle50_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle50_5.Top = ctrl.Top - 53
                                        triangle50_5.Left = ctrl.Left
                                        triangle50_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Next, a side neighbour exactly 30 pixels to the left is checked on its "d" edge,
            ' needing couleur 3 or 4. A match stores its value in chiffre3d and sets trd3; a
            ' mismatch undoes the drop and re-enables the piece.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_5.Left - 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 pixels to the right is then checked on its "g" edge, needing
            ' couleur 1 or 4. A match also sets trd3, and a mismatch undoes the drop in the same
            ' way.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle50_5.Left + 30 = ctrl3.Left And triangle50_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap is checked again at the spot chosen by the placement-3 snap, for the same
            ' reason as after placement 2.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                    triangle50_5.Enabled = True
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    triangle50_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In placement 3's form, row 1 pairs the anchor's chiffre2h with this piece's
            ' chiffre1b. When trd3 is set, row 2 shows chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' These blanking and disabling rules are the same as in the other placements,
                ' keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The m labels follow the same rule as the other placements, applied to rows that
                ' placement 3 filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because placements 2 and 3 run only after
        ' the earlier ones found nothing. So an accepted drop that reaches this point adds exactly
        ' one to compteurtriangle, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor in any placement, the piece goes back to triangle50_2's position. This
        ' path never disables it, so Enabled keeps whatever value it already had.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_5.Top = triangle50_2.Top
            triangle50_5.Left = triangle50_2.Left
        End If

    End Sub

End Class
