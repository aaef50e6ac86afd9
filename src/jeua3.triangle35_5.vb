' Handles the release of the triangle35_5 puzzle piece on Panel1: it either swaps the piece for
' triangle35_6 or snaps it beside or above a piece already placed, then opens a calculseul
' arithmetic exercise built from the numbers on the touching edges. The attachment attempts run in
' a fixed order (right of a placed piece, then left of one, then above one), and each later
' attempt runs only when the earlier ones set no flag. Every attempt follows the same sequence:
' find the main neighbour, check the other side and the piece below, reject exact overlaps, then
' fill the exercise window. Before each couleur_triangle call the code sets couleur1, and before
' each chiffrage call it sets chiffre; it then reads couleur, chiffred, chiffreg or chiffreh. The
' trg/trd/trh flags and the chiffre2x/3x/4h values carry results from the search loops to the
' window-filling code and the move counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right-click swaps this piece for triangle35_6; left release ends the drag. On every other
    ''' release the handler then tries to attach the piece to a placed piece: first to its right,
    ''' then to its left, then above it. Each successful snap opens one calculseul exercise window.
    ''' </summary>
    Private Sub triangle35_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_5.MouseUpEvent
        ' Right button: hide this piece and show triangle35_6 in its place, on top of the other
        ' controls. The placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle35_5.Visible = False
            triangle35_6.Visible = True
            triangle35_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears the drag flag; a release with any other non-right button
            ' still runs the placement checks below without touching _mouseDown.
            _mouseDown = False
        End If
        ' All nine flags start at 0 on every release, so a snap recorded by an earlier drop cannot
        ' open a window or bump the counter now. The trgN flags record the main attachment of
        ' attempt N, and trdN/trhN record extra side and below neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's g, d and b edges. In the exercises they are
        ' always the second operand and are paired with the neighbour's number on the facing edge.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 4

        ' Builds every candidate name "triangle{a}_{b}" for a = 1..61 and even b = 2, 4, 6, then
        ' scans all Panel1 controls for each name. That gives 183 names times the control count
        ' per pass.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    ' A candidate must be disabled, which is how placed pieces are marked (this
                    ' handler disables triangle35_5 when it snaps). Its Top must also lie more
                    ' than one triangle1_1 height above socle1.Top, so pieces resting that close
                    ' to the base are never used as the main anchor.
                    If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - (triangle1_1.Height)) Then
                        ' Mid from position 9 skips the 8 letters of "triangle". For
                        ' "triangle12_4" it yields "12_4" (a length of 12 just takes the rest), so
                        ' couleur1 becomes "coul12_4d", which names the neighbour's d edge.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        ' The code reads couleur right after this call, so the call is what
                        ' supplies the edge colour tested below. It runs for every placed
                        ' candidate, including ones far from the drop point.
                        Call couleur_triangle()
                        ' Snap window of ±10 pixels around the spot 30 pixels right of the
                        ' candidate at the same Top. Example: candidate at Left 200, Top 100; a
                        ' drop at Left 237, Top 95 gives 237-230 = 7 and 95-100 = -5, so both are
                        ' inside the window and the piece moves to Left 230, Top 100.
                        If (triangle35_5.Top - ctrl.Top <= 10) And (triangle35_5.Top - ctrl.Top >= -10) And (triangle35_5.Left - (ctrl.Left + 30) <= 10) And (triangle35_5.Left - (ctrl.Left + 30) >= -10) Then
                            ' The neighbour's d edge is accepted only for colour codes 3 or 4. Any
                            ' other code sends the piece back to triangle35_2's position and ends
                            ' the handler without a window.
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffrage is given the same "coul..d" name and then read through
                                ' chiffred, which becomes the first operand of exercise row 1.
                                Call chiffrage()

                                chiffre2d = chiffred
                                ' The piece takes the exact snapped coordinates and is disabled,
                                ' which marks it as placed. The scan keeps going, so a later
                                ' candidate is measured against the snapped position and can
                                ' overwrite chiffre2d or trigger the rejection branch.
                                triangle35_5.Top = ctrl.Top
                                triangle35_5.Left = ctrl.Left + 30
                                triangle35_5.Enabled = False
                                trg1 = 1
                            Else
                                ' Rejection restores the position of triangle35_2, and the later
                                ' passes and the counter are skipped by Exit Sub.
                                triangle35_5.Top = triangle35_2.Top
                                triangle35_5.Left = triangle35_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, this pass looks for a placed piece touching its opposite (right)
        ' side, with no socle height filter, to add exercise row 2.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact match only: the neighbour must sit exactly 30 pixels right
                                ' at the same Top. Because the snap set exact coordinates, a piece
                                ' in the grid matches without tolerance.
                                If (triangle35_5.Left + 30) = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                    ' The right neighbour's g edge accepts colour codes 2 or 4.
                                    ' Otherwise the piece goes back to triangle35_2, is re-enabled
                                    ' so it is no longer counted as placed, and the handler ends.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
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
        ' This pass checks for a placed piece directly below, 53 pixels lower at the same Left, to
        ' add exercise row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Example: this piece at Top 247, Left 120 matches a placed piece
                                ' at Top 300, Left 120, because 247 + 53 = 300.
                                If (triangle35_5.Top + 53) = ctrl3.Top And triangle35_5.Left = ctrl3.Left Then
                                    ' The lower piece's h edge accepts colour codes 1 or 4, and
                                    ' its number becomes chiffre4h. A mismatch undoes the
                                    ' placement as in the side check.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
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
        ' Overlap guard over odd-suffix names (1, 3, 5). This runs even when no snap happened, so
        ' a piece left exactly on top of a placed odd-suffix piece is also sent back.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle35_5 has suffix 5 and is itself disabled after snapping, so
                            ' without the name exclusion it would always match its own coordinates
                            ' and every snap would be undone.
                            If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                triangle35_5.Enabled = True
                                triangle35_5.Top = triangle35_2.Top
                                triangle35_5.Left = triangle35_2.Left
                                triangle35_5.Enabled = True
                                ' Leaving here skips the exercise window and the counter, although
                                ' chiffre2d and the flags may already hold values from this
                                ' release.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' One calculseul window is created per successful right-side snap. It is shown first and
        ' then filled, and rows 2 and 3 are filled only when their flags are set.
        If trg1 = 1 Then
            Dim calcul2d As New calculseul
            calcul2d.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". For any other
            ' value, row 1's numbers and sign are left as calculseul sets them.
            If operation = 1 Then
                calcul2d.chiffre1.Text = chiffre2d
                calcul2d.chiffre2.Text = chiffre1g
                calcul2d.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first so the expected result is not
                ' negative. Example: chiffre2d = 2 and chiffre1g = 3 gives "3 - 2". On equal
                ' values the Else branch runs, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul2d.chiffre1.Text = chiffre2d
                    calcul2d.chiffre2.Text = chiffre1g
                Else
                    calcul2d.chiffre1.Text = chiffre1g
                    calcul2d.chiffre2.Text = chiffre2d
                End If
                calcul2d.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int gives 1 or 2.
                ' Each operand order is therefore about equally likely for multiplication, which
                ' is commutative.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul2d.chiffre1.Text = chiffre2d
                    calcul2d.chiffre2.Text = chiffre1g
                Else
                    calcul2d.chiffre1.Text = chiffre1g
                    calcul2d.chiffre2.Text = chiffre2d
                End If
                calcul2d.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first. For example, 3 and 9 display as "9 :
                ' 3". The code does not check whether the division is exact.
                If chiffre2d > chiffre1g Then
                    calcul2d.chiffre1.Text = chiffre2d
                    calcul2d.chiffre2.Text = chiffre1g
                Else
                    calcul2d.chiffre1.Text = chiffre1g
                    calcul2d.chiffre2.Text = chiffre2d
                End If
                calcul2d.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g number (chiffre3g) with this piece's d number,
            ' using the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul2d.chiffre3.Text = chiffre3g
                    calcul2d.chiffre4.Text = chiffre1d
                    calcul2d.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2d.chiffre3.Text = chiffre3g
                        calcul2d.chiffre4.Text = chiffre1d
                    Else
                        calcul2d.chiffre3.Text = chiffre1d
                        calcul2d.chiffre4.Text = chiffre3g
                    End If
                    calcul2d.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2d.chiffre3.Text = chiffre3g
                        calcul2d.chiffre4.Text = chiffre1d
                    Else
                        calcul2d.chiffre3.Text = chiffre1d
                        calcul2d.chiffre4.Text = chiffre3g
                    End If
                    calcul2d.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul2d.chiffre3.Text = chiffre3g
                        calcul2d.chiffre4.Text = chiffre1d
                    Else
                        calcul2d.chiffre3.Text = chiffre1d
                        calcul2d.chiffre4.Text = chiffre3g
                    End If
                    calcul2d.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower piece's h number (chiffre4h) with this piece's b number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul2d.chiffre5.Text = chiffre4h
                    calcul2d.chiffre6.Text = chiffre1b
                    calcul2d.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul2d.chiffre5.Text = chiffre4h
                        calcul2d.chiffre6.Text = chiffre1b
                    Else
                        calcul2d.chiffre5.Text = chiffre1b
                        calcul2d.chiffre6.Text = chiffre4h
                    End If
                    calcul2d.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2d.chiffre5.Text = chiffre4h
                        calcul2d.chiffre6.Text = chiffre1b
                    Else
                        calcul2d.chiffre5.Text = chiffre1b
                        calcul2d.chiffre6.Text = chiffre4h
                    End If
                    calcul2d.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul2d.chiffre5.Text = chiffre4h
                        calcul2d.chiffre6.Text = chiffre1b
                    Else
                        calcul2d.chiffre5.Text = chiffre1b
                        calcul2d.chiffre6.Text = chiffre4h
                    End If
                    calcul2d.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" in every cell, and their result box is disabled so
            ' nothing can be typed there.
            If trd1 = 0 Then
                calcul2d.chiffre3.Text = "/"
                calcul2d.chiffre4.Text = "/"
                calcul2d.resultat2.Text = "/"
                calcul2d.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul2d.chiffre5.Text = "/"
                calcul2d.chiffre6.Text = "/"
                calcul2d.resultat3.Text = "/"
                calcul2d.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is also blanked and disabled, because there is
            ' nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul2d.total.Text = "/"
                calcul2d.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each active row are prefixed with
            ' nombrechiffre followed by " x". Rows 2 and 3 get them only when their flags are set.
            If chiffremultiple = 1 Then
                calcul2d.m1.Text = nombrechiffre & " x"
                calcul2d.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul2d.m3.Text = nombrechiffre & " x"
                    calcul2d.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul2d.m5.Text = nombrechiffre & " x"
                    calcul2d.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second attempt, run only if the right-side search never snapped: attach to the left of a
        ' placed piece, with the same height filter and ±10 window as before.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - (triangle1_1.Height)) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            Call couleur_triangle()
                            ' The target spot is 30 pixels left of the candidate. Example:
                            ' candidate at Left 200, Top 100; a drop at Left 165, Top 108 gives
                            ' 165-170 = -5 and 8, so the piece snaps to Left 170, Top 100.
                            If (triangle35_5.Top - ctrl.Top <= 10) And (triangle35_5.Top - ctrl.Top >= -10) And (triangle35_5.Left - (ctrl.Left - 30) <= 10) And (triangle35_5.Left - (ctrl.Left - 30) >= -10) Then
                                ' Here the candidate's g edge is the one tested, and colour codes
                                ' 2 or 4 are accepted.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    Call chiffrage()
                                    chiffre2g = chiffreg
                                    triangle35_5.Top = ctrl.Top
                                    triangle35_5.Left = ctrl.Left - 30
                                    triangle35_5.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only in this left-attachment case and is
                                    ' not read anywhere in this handler.
                                    gauche = 1
                                Else
                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks on the far (left) side of the snapped piece, exactly 30 pixels left at the
            ' same Top, for a neighbour whose d edge has code 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle35_5.Left - 30) = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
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
            ' Same below-check as in the first attempt: a placed piece exactly 53 pixels lower
            ' whose h edge has code 1 or 4 supplies chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If (triangle35_5.Top + 53) = ctrl3.Top And triangle35_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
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

            ' Overlap guard as above, excluding triangle35_5 itself. It runs whether or not the
            ' left snap succeeded.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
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
            ' In the left-attachment window, row 1 pairs the anchor's g number (chiffre2g) with
            ' this piece's d number, and row 2 pairs the left neighbour's d number (chiffre3d)
            ' with this piece's g number.
            If trg2 = 1 Then
                Dim calcul2g As New calculseul
                calcul2g.Show()
                If operation = 1 Then
                    calcul2g.chiffre1.Text = chiffre2g
                    calcul2g.chiffre2.Text = chiffre1d
                    calcul2g.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If
                    calcul2g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin toss as before: mul is 1 or 2, which decides only the display
                    ' order for "x".
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If
                    calcul2g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If
                    calcul2g.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2g.chiffre3.Text = chiffre3d
                        calcul2g.chiffre4.Text = chiffre1g
                        calcul2g.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2g.chiffre5.Text = chiffre4h
                        calcul2g.chiffre6.Text = chiffre1b
                        calcul2g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = ":"
                    End If
                End If
                ' Blanking rules are the same as in the first window, driven here by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calcul2g.chiffre3.Text = "/"
                    calcul2g.chiffre4.Text = "/"
                    calcul2g.resultat2.Text = "/"
                    calcul2g.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2g.chiffre5.Text = "/"
                    calcul2g.chiffre6.Text = "/"
                    calcul2g.resultat3.Text = "/"
                    calcul2g.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2g.total.Text = "/"
                    calcul2g.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul2g.m1.Text = nombrechiffre & " x"
                    calcul2g.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2g.m3.Text = nombrechiffre & " x"
                        calcul2g.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2g.m5.Text = nombrechiffre & " x"
                        calcul2g.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Third attempt, run only if neither side attachment snapped: place this piece on top of a
        ' placed piece, 53 pixels above it at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And ctrl.Top < (socle1.Top - (triangle1_1.Height)) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                            Call couleur_triangle()
                            ' Example: candidate at Top 300, Left 120; a drop at Top 250, Left 125
                            ' gives 250-300+53 = 3 and 5, both within ±10, so the piece snaps to
                            ' Top 247, Left 120.
                            If (triangle35_5.Top - ctrl.Top + 53 <= 10) And (triangle35_5.Top - ctrl.Top + 53 >= -10) And (triangle35_5.Left - ctrl.Left <= 10) And (triangle35_5.Left - ctrl.Left >= -10) Then
                                ' The lower piece's h edge must have code 1 or 4, and its number
                                ' becomes chiffre2h for row 1.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                    Call chiffrage()
                                    chiffre2h = chiffreh
                                    ' Moving the piece up by 53 pixels makes the below-piece test
                                    ' of the earlier attempts hold exactly, with the anchor at Top
                                    ' + 53.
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
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 pixels to the left whose d edge has code 3 or 4.
            ' Its number fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle35_5.Left - 30) = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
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
            ' Looks for a placed piece exactly 30 pixels to the right whose g edge has code 2 or
            ' 4. This check also sets trd3, so either side neighbour enables row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle35_5.Left + 30) = ctrl3.Left And triangle35_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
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
            ' Overlap guard for the above-attachment attempt, with the same self-exclusion by
            ' name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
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
            ' In this window, row 1 pairs the anchor's h number (chiffre2h) with this piece's b
            ' number, and row 2 shows chiffre3d against this piece's g number.
            If trg3 = 1 Then
                Dim calcul2h As New calculseul
                calcul2h.Show()
                If operation = 1 Then
                    calcul2h.chiffre1.Text = chiffre2h
                    calcul2h.chiffre2.Text = chiffre1b
                    calcul2h.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul2h.chiffre1.Text = chiffre2h
                        calcul2h.chiffre2.Text = chiffre1b
                    Else
                        calcul2h.chiffre1.Text = chiffre1b
                        calcul2h.chiffre2.Text = chiffre2h
                    End If
                    calcul2h.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2h.chiffre1.Text = chiffre2h
                        calcul2h.chiffre2.Text = chiffre1b
                    Else
                        calcul2h.chiffre1.Text = chiffre1b
                        calcul2h.chiffre2.Text = chiffre2h
                    End If
                    calcul2h.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2h.chiffre1.Text = chiffre2h
                        calcul2h.chiffre2.Text = chiffre1b
                    Else
                        calcul2h.chiffre1.Text = chiffre1b
                        calcul2h.chiffre2.Text = chiffre2h
                    End If
                    calcul2h.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul2h.chiffre3.Text = chiffre3d
                        calcul2h.chiffre4.Text = chiffre1g
                        calcul2h.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2h.chiffre3.Text = chiffre3d
                            calcul2h.chiffre4.Text = chiffre1g
                        Else
                            calcul2h.chiffre3.Text = chiffre1g
                            calcul2h.chiffre4.Text = chiffre3d
                        End If
                        calcul2h.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2h.chiffre3.Text = chiffre3d
                            calcul2h.chiffre4.Text = chiffre1g
                        Else
                            calcul2h.chiffre3.Text = chiffre1g
                            calcul2h.chiffre4.Text = chiffre3d
                        End If
                        calcul2h.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2h.chiffre3.Text = chiffre3d
                            calcul2h.chiffre4.Text = chiffre1g
                        Else
                            calcul2h.chiffre3.Text = chiffre1g
                            calcul2h.chiffre4.Text = chiffre3d
                        End If
                        calcul2h.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1, using chiffre4h and chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2h.chiffre5.Text = chiffre4h
                        calcul2h.chiffre6.Text = chiffre1b
                        calcul2h.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2h.chiffre5.Text = chiffre4h
                            calcul2h.chiffre6.Text = chiffre1b
                        Else
                            calcul2h.chiffre5.Text = chiffre1b
                            calcul2h.chiffre6.Text = chiffre4h
                        End If
                        calcul2h.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2h.chiffre5.Text = chiffre4h
                            calcul2h.chiffre6.Text = chiffre1b
                        Else
                            calcul2h.chiffre5.Text = chiffre1b
                            calcul2h.chiffre6.Text = chiffre4h
                        End If
                        calcul2h.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2h.chiffre5.Text = chiffre4h
                            calcul2h.chiffre6.Text = chiffre1b
                        Else
                            calcul2h.chiffre5.Text = chiffre1b
                            calcul2h.chiffre6.Text = chiffre4h
                        End If
                        calcul2h.signe3.Text = ":"
                    End If
                End If
                ' Blanking and total rules are the same as in the other two windows, using trd3
                ' and trh3.
                If trd3 = 0 Then
                    calcul2h.chiffre3.Text = "/"
                    calcul2h.chiffre4.Text = "/"
                    calcul2h.resultat2.Text = "/"
                    calcul2h.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2h.chiffre5.Text = "/"
                    calcul2h.chiffre6.Text = "/"
                    calcul2h.resultat3.Text = "/"
                    calcul2h.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2h.total.Text = "/"
                    calcul2h.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul2h.m1.Text = nombrechiffre & " x"
                    calcul2h.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2h.m3.Text = nombrechiffre & " x"
                        calcul2h.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2h.m5.Text = nombrechiffre & " x"
                        calcul2h.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The move counter goes up by one per release that snapped, no matter which attempt
        ' succeeded, and the compteur label shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A release that snapped nowhere sends the piece back to triangle35_2's position. Its
        ' Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_5.Top = triangle35_2.Top
            triangle35_5.Left = triangle35_2.Left
        End If
    End Sub
End Class
