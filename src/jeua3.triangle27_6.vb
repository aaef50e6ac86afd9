' Handles a mouse release on the triangle27_6 piece in Panel1 by trying to snap it against a piece
' that is already placed (disabled), checking colour matches with other touching pieces, and
' opening a calculseul form filled with arithmetic problems built from the numbers on the touching
' edges. Three placements are tried in a fixed order: to the right of an anchor, to its left, then
' below it. A later attempt runs only when the earlier ones found no anchor, as tracked by trg1,
' trg2 and trg3. Each check stores a name in couleur1 or chiffre, then calls couleur_triangle or
' chiffrage and reads couleur, chiffreg, chiffred or chiffreb, so the assignment must come before
' the call. A colour clash or an overlap puts the piece back at triangle27_1's position and ends
' the handler.
Imports System.Runtime.InteropServices
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' e.button tells which button was released. A value of 2 takes the early exit below, 1 also
    ''' clears _mouseDown, and any other value still goes through every placement check.
    ''' </summary>
    Private Sub triangle27_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_6.MouseUpEvent
        ' Holds one calculseul form per kind of placement. The three attempts exclude each other,
        ' so one release opens at most one of these forms.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' Right button: hides this piece and shows triangle27_1 in its place, in front of
        ' overlapping controls. The placement checks below do not run for triangle27_6.
        If e.button = 2 Then
            triangle27_6.Visible = False
            triangle27_1.Visible = True
            triangle27_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release ends the drag state kept in _mouseDown.
            _mouseDown = False
        End If
        ' The trgN, trdN and trhN flags are not declared in this method. They are reset here so
        ' that a value left from an earlier release cannot add rows or skip an attempt. trgN means
        ' attempt N found an anchor, and trdN and trhN mean that attempt found its second and
        ' third neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own fixed edge numbers: 5 on the g edge, 7 on the d edge and 4 on
        ' the h edge. Each one is the second operand of the problem for the edge it sits on.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1h = 4

        ' Every lookup below searches only Panel1.Controls, so pieces outside Panel1 never take
        ' part in placement.
        With Panel1
            ' Builds every name triangleA_B, with A from 1 to 61 and B in 1, 3 and 5, which is 183
            ' names. For each name it walks all of Panel1's controls to find the match, so only
            ' odd-suffix pieces can act as anchors in this scan.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In .Controls
                        If ctrl.Name = triangle Then
                            ' The anchor must already be placed (disabled). This piece's Top must
                            ' also lie above socle1.Top by more than triangle1_1.Height, so a
                            ' piece dropped lower than that finds no anchor in this attempt.
                            If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Mid from position 9 skips the eight letters of "triangle" and
                                ' keeps the rest, since 12 is longer than any remainder. For
                                ' example, triangle12_3 gives "coul12_3d", which names that
                                ' anchor's d edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                                couleur_triangle()
                                ' Accepts a drop within 10 pixels of the spot just right of the
                                ' anchor. With the anchor at Left 200 and Top 100, a drop at Left
                                ' 236 and Top 95 gives 236 - 230 = 6 and 95 - 100 = -5, so the
                                ' piece snaps to Left 230, Top 100.
                                If triangle27_6.Top - ctrl.Top <= 10 And triangle27_6.Top - ctrl.Top >= -10 And triangle27_6.Left - (ctrl.Left + 30) <= 10 And triangle27_6.Left - (ctrl.Left + 30) >= -10 Then
                                    ' The anchor's d edge must give couleur 2 or 4. Across this
                                    ' handler, 4 passes every edge test, while 1, 2 and 3 each
                                    ' pass only the g, d or b test.
                                    If (couleur = 2 Or couleur = 4) Then
                                        ' chiffrage runs on the same anchor name used for the
                                        ' colour test, and its result is read from chiffred. That
                                        ' value becomes the first operand of row 1, paired with
                                        ' this piece's g number.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                        chiffrage()
                                        chiffre2d = chiffred
                                        ' Snapping to exact coordinates matters because the
                                        ' neighbour and overlap tests that follow compare
                                        ' positions with strict equality.
                                        triangle27_6.Top = ctrl.Top
                                        triangle27_6.Left = ctrl.Left + 30
                                        ' Disabling the piece marks it as placed. This is the same
                                        ' mark every scan uses to find placed pieces, so other
                                        ' pieces can now use this one as an anchor.
                                        triangle27_6.Enabled = False
                                        trg1 = 1
                                    Else
                                        ' On a colour clash the piece goes back to triangle27_1's
                                        ' position and the handler returns. No form opens and the
                                        ' counter does not change.
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The piece now sits at exact coordinates, so this scan looks for a placed piece at
            ' exactly 30 pixels to its right. The g edge of that piece touches this piece's d
            ' edge.
            If trg1 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In .Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' Names the candidate's g edge, because that edge faces this
                                    ' piece's d edge.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                    couleur_triangle()
                                    ' This is a strict match, unlike the 10-pixel tolerance used
                                    ' for the anchor. A neighbour one pixel off is ignored rather
                                    ' than rejected.
                                    If triangle27_6.Left + 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                        ' A right-hand neighbour's g edge must give 1 or 4. On a
                                        ' match, chiffre3g becomes the first operand of row 2,
                                        ' paired with chiffre1d.
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd1 = 1
                                        Else
                                            ' Unlike a rejection during the anchor scan, this one
                                            ' also re-enables the piece, so it is no longer
                                            ' counted as placed.
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed piece directly above this one, with its Top exactly 53 pixels
            ' higher and the same Left. For example, with this piece at Top 153 the match must
            ' have Top 100.
            If trg1 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In .Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' Names the candidate's b edge, because that edge faces this
                                    ' piece's h edge.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle27_6.Top - 53 = ctrl3.Top And triangle27_6.Left = ctrl3.Left Then
                                        ' The piece above must give couleur 3 or 4 on its b edge.
                                        ' On a match, chiffre4b becomes row 3's first operand,
                                        ' paired with chiffre1h.
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh1 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check over the even-suffix names (2, 4 and 6). A placed piece at exactly
            ' this piece's Top and Left rejects the drop. It runs even when no anchor was found,
            ' using the position where the piece was dropped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In .Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test leaves out triangle27_6 itself, since it has an
                                ' even suffix and, once snapped, is disabled at its own position.
                                If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name() <> "triangle27_6" Then
                                    ' Re-enables the piece so it is no longer marked as placed,
                                    ' then moves it back to triangle27_1's position.
                                    triangle27_6.Enabled = True
                                    triangle27_6.Top = triangle27_1.Top
                                    triangle27_6.Left = triangle27_1.Left
                                    triangle27_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the problem form only after every rejection test has passed, so a rejected
            ' drop never shows a form.
            If trg1 = 1 Then
                ' A new calculseul is created on each success and shown without blocking, so this
                ' handler goes on to fill its fields after it appears.
                calcul1 = New calculseul()
                calcul1.Show()
                ' operation picks the sign for every row: 1 gives "+", 2 gives "-", 3 gives "x"
                ' and 4 gives ":". Any other value leaves the operand and sign fields of that row
                ' as the form set them.
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction, the operand that compares greater goes first. With
                    ' chiffre2d at 3 and chiffre1g at 5, the row reads 5 - 3. When the two are
                    ' equal, the Else branch puts this piece's number first.
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Randomize reseeds the generator. Because Rnd is in [0, 1), Int(2 * Rnd() +
                    ' 1) is 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which puts this
                    ' piece's number first in the product.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division orders its operands the same way as subtraction, with the operand
                    ' that compares greater as the dividend.
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If
                    calcul1.signe1.Text = ":"
                End If
                ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
                ' neighbour's g number with this piece's d number.
                If trd1 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Row 3 is filled only when a piece was found directly above. It pairs that
                ' piece's b number with this piece's h number.
                If trh1 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If
                ' A row with no neighbour shows "/" in its operands and result, and its result box
                ' is disabled so it cannot be answered.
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
                ' When only row 1 exists, the total box also shows "/" and is disabled.
                If trd1 = 0 And trh1 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If
                ' When chiffremultiple is 1, nombrechiffre followed by " x" prefixes each operand
                ' label. m1 and m2 always get it, while m3 to m6 get it only for rows that were
                ' filled.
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
            ' Second attempt, run only when no anchor was found on the left: it tries to snap this
            ' piece just to the left of a placed piece.
            If trg1 = 0 Then
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In .Controls
                            If ctrl.Name = triangle Then
                                ' Uses the same rule as the first attempt: the anchor must be
                                ' placed and the piece must be high enough above socle1.
                                If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
                                    ' Names the anchor's g edge, because this piece would touch it
                                    ' with its own d edge.
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Target Left is the anchor's Left minus 30, within 10 pixels.
                                    ' With the anchor at Left 200, a drop at Left 165 gives 165 -
                                    ' 170 = -5, so the piece snaps to 170.
                                    If triangle27_6.Top - ctrl.Top <= 10 And triangle27_6.Top - ctrl.Top >= -10 And triangle27_6.Left - (ctrl.Left - 30) <= 10 And triangle27_6.Left - (ctrl.Left - 30) >= -10 Then
                                        ' The anchor's g edge must give 1 or 4. chiffre2g then
                                        ' pairs with chiffre1d in row 1.
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                            chiffrage()
                                            chiffre2g = chiffreg
                                            triangle27_6.Top = ctrl.Top
                                            triangle27_6.Left = ctrl.Left - 30
                                            triangle27_6.Enabled = False
                                            trg2 = 1
                                            ' gauche is set only by this attempt, and this handler
                                            ' never clears it.
                                            gauche = 1
                                        Else
                                            ' A colour clash returns the piece without re-enabling
                                            ' it, the same as in the first attempt's anchor scan.
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' After snapping to the left, this scan looks for a placed piece exactly 30 pixels
                ' further left. Its d edge touches this piece's g edge.
                If trg2 = 1 Then
                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In .Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle27_6.Left - 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                            ' The left neighbour must give 2 or 4. chiffre3d then
                                            ' pairs with chiffre1g in row 2.
                                            If (couleur = 2 Or couleur = 4) Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd2 = 1
                                            Else
                                                triangle27_6.Top = triangle27_1.Top
                                                triangle27_6.Left = triangle27_1.Left
                                                triangle27_6.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                ' Same above-neighbour test as in the first attempt. It overwrites chiffre4b and
                ' sets trh2.
                If trg2 = 1 Then
                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In .Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                        couleur_triangle()
                                        If triangle27_6.Top - 53 = ctrl3.Top And triangle27_6.Left = ctrl3.Left Then
                                            If (couleur = 3 Or couleur = 4) Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                                chiffrage()
                                                chiffre4b = chiffreb
                                                trh2 = 1
                                            Else
                                                triangle27_6.Top = triangle27_1.Top
                                                triangle27_6.Left = triangle27_1.Left
                                                triangle27_6.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                ' Overlap check for the position reached by this attempt. It follows the same rule
                ' as the earlier overlap check.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In .Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    ' Excludes this piece's own name for the same reason as the
                                    ' first overlap check.
                                    If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name() <> "triangle27_6" Then
                                        triangle27_6.Enabled = True
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        triangle27_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' Builds the form for a left placement. Row 1 pairs the anchor's g number
                ' (chiffre2g) with this piece's d number (chiffre1d).
                If trg2 = 1 Then
                    calcul2 = New calculseul()
                    calcul2.Show()
                    If operation = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                        calcul2.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction puts the operand that compares greater first. For example,
                        ' chiffre2g at 9 and chiffre1d at 7 read 9 - 7.
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        ' Same coin flip as before, deciding which number leads the product.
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
                    ' Row 2 pairs the left neighbour's d number with this piece's g number.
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
                    ' Row 3 pairs the b number of the piece above with this piece's h number.
                    If trh2 = 1 Then
                        If operation = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                            calcul2.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul2.chiffre5.Text = chiffre4b
                                calcul2.chiffre6.Text = chiffre1h
                            Else
                                calcul2.chiffre5.Text = chiffre1h
                                calcul2.chiffre6.Text = chiffre4b
                            End If
                            calcul2.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul2.chiffre5.Text = chiffre4b
                                calcul2.chiffre6.Text = chiffre1h
                            Else
                                calcul2.chiffre5.Text = chiffre1h
                                calcul2.chiffre6.Text = chiffre4b
                            End If
                            calcul2.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4b > chiffre1h Then
                                calcul2.chiffre5.Text = chiffre4b
                                calcul2.chiffre6.Text = chiffre1h
                            Else
                                calcul2.chiffre5.Text = chiffre1h
                                calcul2.chiffre6.Text = chiffre4b
                            End If
                            calcul2.signe3.Text = ":"
                        End If
                    End If
                    ' Rows with no neighbour show "/" and their result boxes are disabled, as in
                    ' the first form.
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
                    ' With neither extra row present, the total box shows "/" and is disabled.
                    If trd2 = 0 And trh2 = 0 Then
                        calcul2.total.Text = "/"
                        calcul2.total.Enabled = False
                    End If
                    ' Operand labels get the nombrechiffre prefix only for the rows that were
                    ' filled.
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
            ' Third attempt, run only when neither side placement found an anchor: it tries to
            ' snap this piece directly below a placed piece.
            If trg1 = 0 And trg2 = 0 Then
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In .Controls
                            If ctrl.Name = triangle Then
                                ' Same anchor and height rule as the other attempts.
                                If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
                                    ' Names the anchor's b edge, because this piece would sit
                                    ' under it and touch it with its h edge.
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Allows 10 pixels around the spot 53 pixels below the anchor.
                                    ' With the anchor at Top 100 and Left 200, a drop at Top 158
                                    ' and Left 195 gives 158 - 100 - 53 = 5 and a Left gap of -5,
                                    ' so the piece snaps to Top 153, Left 200.
                                    If triangle27_6.Top - ctrl.Top - 53 <= 10 And triangle27_6.Top - ctrl.Top - 53 >= -10 And triangle27_6.Left - ctrl.Left <= 10 And triangle27_6.Left - ctrl.Left >= -10 Then
                                        ' The anchor's b edge must give 3 or 4. chiffre2b then
                                        ' pairs with chiffre1h in row 1.
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            ' The +53 offset matches the vertical spacing that the
                                            ' above-neighbour tests in the other attempts look
                                            ' for.
                                            triangle27_6.Top = ctrl.Top + 53
                                            triangle27_6.Left = ctrl.Left
                                            triangle27_6.Enabled = False
                                            trg3 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' Once the piece is below its anchor, this scan looks for a placed piece exactly
                ' 30 pixels to its left. That piece's d edge touches this piece's g edge.
                If trg3 = 1 Then
                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In .Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle27_6.Left - 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                            ' The left neighbour must give 2 or 4. chiffre3d fills
                                            ' row 2 alongside chiffre1g.
                                            If (couleur = 2 Or couleur = 4) Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle27_6.Top = triangle27_1.Top
                                                triangle27_6.Left = triangle27_1.Left
                                                triangle27_6.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                ' Looks for a placed piece exactly 30 pixels to the right. Its g edge touches this
                ' piece's d edge.
                If trg3 = 1 Then
                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In .Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle27_6.Left + 30 = ctrl3.Left And triangle27_6.Top = ctrl3.Top Then
                                            ' The right neighbour must give 1 or 4. chiffre4g
                                            ' fills row 3 alongside chiffre1d.
                                            If (couleur = 1 Or couleur = 4) Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                triangle27_6.Top = triangle27_1.Top
                                                triangle27_6.Left = triangle27_1.Left
                                                triangle27_6.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                ' Overlap check at the position below the anchor, using the same rule as before.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In .Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name() <> "triangle27_6" Then
                                        triangle27_6.Enabled = True
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        triangle27_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' Builds the form for a placement below. Row 1 is anchor b with own h, row 2 is
                ' left neighbour d with own g, and row 3 is right neighbour g with own d.
                If trg3 = 1 Then
                    calcul3 = New calculseul()
                    calcul3.Show()
                    If operation = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                        calcul3.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction puts the operand that compares greater first. With chiffre2b
                        ' at 2 and chiffre1h at 4, the row reads 4 - 2.
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        ' Coin flip that decides the order of the operands for multiplication.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = ":"
                    End If
                    ' In this form, row 2 holds the left neighbour's problem and row 3 holds the
                    ' right neighbour's problem.
                    If trd3 = 1 Then
                        If operation = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                            calcul3.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "x"
                        ElseIf operation = 4 Then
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
                    If trh3 = 1 Then
                        If operation = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                            calcul3.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = ":"
                        End If
                    End If
                    ' Empty rows are marked with "/" and their answer boxes are disabled.
                    If trd3 = 0 Then
                        calcul3.chiffre3.Text = "/"
                        calcul3.chiffre4.Text = "/"
                        calcul3.resultat2.Text = "/"
                        calcul3.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        calcul3.chiffre5.Text = "/"
                        calcul3.chiffre6.Text = "/"
                        calcul3.resultat3.Text = "/"
                        calcul3.resultat3.Enabled = False
                    End If
                    ' The total box stays open only when at least one extra row was filled.
                    If trd3 = 0 And trh3 = 0 Then
                        calcul3.total.Text = "/"
                        calcul3.total.Enabled = False
                    End If
                    ' Applies the nombrechiffre prefix to the operand labels of filled rows only.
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
            ' No attempt found an anchor, so the piece goes back to triangle27_1's position. Its
            ' Enabled state is left as it is.
            If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
                triangle27_6.Top = triangle27_1.Top
                triangle27_6.Left = triangle27_1.Left
            End If
            ' The counter goes up once per successful placement and is shown in compteur. Since
            ' the attempts exclude each other, one release adds at most 1.
            If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
                compteurtriangle = compteurtriangle + 1
                compteur.Text = compteurtriangle
            End If
        End With
    End Sub

End Class
