' Handles the release of one draggable triangle piece, triangle49_6, on a board panel. It tries to
' snap the piece against a piece already placed, checks that the edges that now touch have
' accepted colours, and then opens a calculseul window that asks for one calculation per pair of
' touching edge numbers. Placed pieces are recognised by Enabled = False and are found by building
' names of the form triangle{n}_{k} and scanning Panel1.Controls for each name. Three snap
' attempts run in order (right of a piece, left of a piece, 53 px below a piece), and only the
' first that snaps goes on to its neighbour and overlap checks. Any rejection sends the piece to
' triangle49_1's spot and leaves the handler, while a surviving placement raises the shared piece
' counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece. This piece's own edge numbers are fixed
    ''' in chiffre1g, chiffre1d and chiffre1h. Each neighbour's edge colour is read through
    ''' couleur_triangle and its number through chiffrage. Every touching pair ends up as one row on
    ''' the calculseul form, with the sign chosen by operation.
    ''' </summary>
    Private Sub triangle49_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_6.MouseUpEvent
        ' A right click hides this piece and brings triangle49_1 to the front. The placement logic
        ' below does not run for this piece.
        If e.Button = 2 Then triangle49_6.Visible = False : triangle49_1.Visible = True : triangle49_1.BringToFront() : Exit Sub
        ' Button 1 is the left button, and only it clears the drag flag. A release of any other
        ' button apart from the right one handled above still runs the placement logic with
        ' _mouseDown left as it was.
        If e.Button = 1 Then _mouseDown = False
        ' trgN marks that attempt N snapped; trdN and trhN mark that the attempt also found a
        ' second and a third matching neighbour. All nine are cleared on every release so that
        ' nothing from an earlier drop is read below.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0

        ' Numbers on this piece's own edges, each paired with a neighbour's number when the form
        ' is filled. In attempt 1, for example, the left neighbour's d value meets chiffre1g = 2.
        chiffre1g = 2 : chiffre1d = 8 : chiffre1h = 1
        ' Attempt 1: snap this piece just right of a placed piece. Candidates run from triangle1_1
        ' to triangle61_5 with odd suffixes 1, 3 and 5 only, so this even-suffixed piece never
        ' tests itself here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each built name is compared with every control in Panel1, so a name with no
                ' matching control simply finds nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) pieces can be snapped to, and only while this
                        ' piece's Top is above socle1.Top minus one piece height
                        ' (triangle1_1.Height). A drop at or below that line skips every
                        ' candidate, and the piece ends up back at its start.
                        If ctrl.Enabled = False And triangle49_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The trailing letter picks the
                            ' candidate's edge: d for its right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before this call and couleur is tested after it;
                            ' every edge check in this handler follows that order.
                            couleur_triangle()
                            ' The tolerance box is ±10 px around the spot 30 px right of the
                            ' candidate. Example: a candidate at Left 200, Top 100 and a drop at
                            ' Left 236, Top 95 give 236 − 230 = 6 and 95 − 100 = −5, both in
                            ' range, so the piece snaps to Left 230, Top 100.
                            If (triangle49_6.Top - ctrl.Top <= 10 And triangle49_6.Top - ctrl.Top >= -10) And (triangle49_6.Left - (ctrl.Left + 30) <= 10 And triangle49_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' The candidate's right edge accepts colours 1 to 4; any other
                                ' colour value rejects the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given the same coul name, and its d result is
                                    ' kept as the number that faces this piece's left edge.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle49_6.Top = ctrl.Top ' position glissade du triangle 
                                    triangle49_6.Left = ctrl.Left + 30 ' position glissade du triangle 
                                    ' Disabling marks the piece as placed, which is the sign of a
                                    ' placed piece in every scan here. The loop keeps running
                                    ' after a match, so a later candidate in scan order that is
                                    ' also in range can move the piece again.
                                    triangle49_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A candidate in range with an unaccepted colour ends the
                                    ' whole release here: no form is shown and nothing is counted.
                                    triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                    triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second check of attempt 1, run only after a snap. It looks, with no tolerance, for a
        ' placed piece exactly 30 px to the right whose left (g) edge now touches this piece's
        ' right edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match only. Example: a piece snapped to Left 230, Top 100
                                ' pairs only with a placed piece at Left 260, Top 100.
                                If triangle49_6.Left + 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                    ' A left edge accepts only colours 1 and 4, a narrower set
                                    ' than a right edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This value becomes the partner of chiffre1d in row 2 of
                                        ' the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' An incompatible neighbour undoes the snap: the piece
                                        ' returns, is made draggable again, and the release ends
                                        ' without a form or a count.
                                        triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                        triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                        triangle49_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check of attempt 1: a placed piece exactly 53 px higher at the same Left, whose b
        ' edge faces this piece's h edge. Example: a piece at Top 153 looks for one at Top 100.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle49_6.Top - 53 = ctrl3.Top) And triangle49_6.Left = ctrl3.Left Then
                                    ' A b edge accepts only colours 3 and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' This value becomes the partner of chiffre1h in row 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rejection as for the right-hand neighbour: undo,
                                        ' re-enable, leave.
                                        triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                        triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                        triangle49_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test: a placed piece with an even suffix (2, 4 or 6) at exactly this spot means
        ' the slot is taken, so the piece goes back and is re-enabled. This piece is skipped by
        ' name because it is itself disabled after a snap. The test runs whether or not attempt 1
        ' snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                triangle49_6.Enabled = True
                                triangle49_6.Top = triangle49_1.Top
                                triangle49_6.Left = triangle49_1.Left
                                triangle49_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Attempt 1 survived every check, so a new calculseul window gets one row per touching
        ' pair. Row 1 (chiffre1 and chiffre2) is always filled; rows 2 and 3 are filled only when
        ' trd1 and trh1 were set.
        If trg1 = 1 Then
            ' A fresh window is made for each placement, and the only reference to it is this
            ' local.
            Dim fenseul1 As New calculseul
            fenseul1.Show()
            ' Timer2 is started and valide is set to "1" for every successful placement, in all
            ' three attempts alike.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 is +, 2 is −, 3 is x, 4 is :. Any other value leaves the
            ' sign and operand fields of row 1 unset here.
            If operation = 1 Then
                fenseul1.chiffre1.Text = chiffre2d
                fenseul1.chiffre2.Text = chiffre1g
                fenseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares larger with > is written first. Example:
                ' a neighbour d value of 5 against this piece's 2 gives 5 − 2, while a d value of
                ' 1 gives 2 − 1.
                If chiffre2d > chiffre1g Then
                    fenseul1.chiffre1.Text = chiffre2d
                    fenseul1.chiffre2.Text = chiffre1g
                Else
                    fenseul1.chiffre1.Text = chiffre1g
                    fenseul1.chiffre2.Text = chiffre2d
                End If
                fenseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) maps Rnd's range [0,
                ' 1) to 1 or 2, so the two factors appear in either order with even odds. Example:
                ' Rnd = 0.7 gives Int(2.4) = 2, so chiffre1g is written first.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    fenseul1.chiffre1.Text = chiffre2d
                    fenseul1.chiffre2.Text = chiffre1g
                Else
                    fenseul1.chiffre1.Text = chiffre1g
                    fenseul1.chiffre2.Text = chiffre2d
                End If
                fenseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    fenseul1.chiffre1.Text = chiffre2d
                    fenseul1.chiffre2.Text = chiffre1g
                Else
                    fenseul1.chiffre1.Text = chiffre1g
                    fenseul1.chiffre2.Text = chiffre2d
                End If
                fenseul1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's g value with this piece's d value, using the
            ' same four cases as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenseul1.chiffre3.Text = chiffre3g
                    fenseul1.chiffre4.Text = chiffre1d
                    fenseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenseul1.chiffre3.Text = chiffre3g
                        fenseul1.chiffre4.Text = chiffre1d
                    Else
                        fenseul1.chiffre3.Text = chiffre1d
                        fenseul1.chiffre4.Text = chiffre3g
                    End If
                    fenseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random value, so two rows can come out
                    ' in different orders.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        fenseul1.chiffre3.Text = chiffre3g
                        fenseul1.chiffre4.Text = chiffre1d
                    Else
                        fenseul1.chiffre3.Text = chiffre1d
                        fenseul1.chiffre4.Text = chiffre3g
                    End If
                    fenseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenseul1.chiffre3.Text = chiffre3g
                        fenseul1.chiffre4.Text = chiffre1d
                    Else
                        fenseul1.chiffre3.Text = chiffre1d
                        fenseul1.chiffre4.Text = chiffre3g
                    End If
                    fenseul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value with this piece's h value.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenseul1.chiffre5.Text = chiffre4b
                    fenseul1.chiffre6.Text = chiffre1h
                    fenseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenseul1.chiffre5.Text = chiffre4b
                        fenseul1.chiffre6.Text = chiffre1h
                    Else
                        fenseul1.chiffre5.Text = chiffre1h
                        fenseul1.chiffre6.Text = chiffre4b
                    End If
                    fenseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        fenseul1.chiffre5.Text = chiffre4b
                        fenseul1.chiffre6.Text = chiffre1h
                    Else
                        fenseul1.chiffre5.Text = chiffre1h
                        fenseul1.chiffre6.Text = chiffre4b
                    End If
                    fenseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenseul1.chiffre5.Text = chiffre4b
                        fenseul1.chiffre6.Text = chiffre1h
                    Else
                        fenseul1.chiffre5.Text = chiffre1h
                        fenseul1.chiffre6.Text = chiffre4b
                    End If
                    fenseul1.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour shows "/" in its row and disables that row's answer box so it
            ' cannot be filled in.
            If trd1 = 0 Then
                fenseul1.chiffre3.Text = "/"
                fenseul1.chiffre4.Text = "/"
                fenseul1.resultat2.Text = "/"
                fenseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenseul1.chiffre5.Text = "/"
                fenseul1.chiffre6.Text = "/"
                fenseul1.resultat3.Text = "/"
                fenseul1.resultat3.Enabled = False
            End If
            ' When only row 1 is in use, the total box is also blanked with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                fenseul1.total.Text = "/"
                fenseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of row 1 and of each filled extra row
            ' get nombrechiffre followed by " x". Labels of unused rows are not touched here.
            If chiffremultiple = 1 Then
                fenseul1.m1.Text = nombrechiffre & " x"
                fenseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenseul1.m3.Text = nombrechiffre & " x"
                    fenseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenseul1.m5.Text = nombrechiffre & " x"
                    fenseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2, tried only if attempt 1 did not snap: place this piece just left of a placed
        ' piece, so that piece's left (g) edge meets this piece's right edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height limit above the base as in attempt 1.
                            If ctrl.Enabled = False And triangle49_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 px left of the candidate, ±10 px each way.
                                ' Example: a candidate at Left 200, Top 100 and a drop at Left
                                ' 165, Top 108 give 165 − 170 = −5 and 8, so the piece moves to
                                ' Left 170, Top 100.
                                If (triangle49_6.Top - ctrl.Top <= 10 And triangle49_6.Top - ctrl.Top >= -10) And (triangle49_6.Left - (ctrl.Left - 30) <= 10 And triangle49_6.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The candidate's left edge accepts only colours 1 and 4, as
                                    ' in attempt 1's right-neighbour check.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' This value becomes row 1's partner of chiffre1d (8).
                                        chiffre2g = chiffreg
                                        triangle49_6.Top = ctrl.Top ' position glissade du triangle 
                                        triangle49_6.Left = ctrl.Left - 30 ' position glissade du triangle 
                                        triangle49_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                        triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Next, the spot exactly 30 px further left is checked for a placed piece whose right
            ' (d) edge now touches this piece's left edge; colours 1 to 4 are accepted there.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_6.Left - 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is also filled by attempt 3; in both
                                            ' attempts it becomes row 2's partner of chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                            triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour check, the same as in attempt 1: 53 px higher, same Left, b edge in
            ' colour 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle49_6.Top - 53 = ctrl3.Top) And triangle49_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' Rejection on the upper edge undoes attempt 2's snap
                                            ' the same way.
                                            triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                            triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap test as after attempt 1, here against attempt 2's final spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                    triangle49_6.Enabled = True
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In attempt 2 the pairs are mirrored. Row 1 is the snapped-to piece's g value against
            ' chiffre1d, row 2 is the left neighbour's d value against chiffre1g, and row 3 is the
            ' upper neighbour as before.
            If trg2 = 1 Then
                Dim fenseul1 As New calculseul
                fenseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    fenseul1.chiffre1.Text = chiffre2g
                    fenseul1.chiffre2.Text = chiffre1d
                    fenseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 3 against chiffre1d = 8 gives 8 − 3.
                    If chiffre2g > chiffre1d Then
                        fenseul1.chiffre1.Text = chiffre2g
                        fenseul1.chiffre2.Text = chiffre1d
                    Else
                        fenseul1.chiffre1.Text = chiffre1d
                        fenseul1.chiffre2.Text = chiffre2g
                    End If
                    fenseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same random ordering of factors as in attempt 1.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        fenseul1.chiffre1.Text = chiffre2g
                        fenseul1.chiffre2.Text = chiffre1d
                    Else
                        fenseul1.chiffre1.Text = chiffre1d
                        fenseul1.chiffre2.Text = chiffre2g
                    End If
                    fenseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenseul1.chiffre1.Text = chiffre2g
                        fenseul1.chiffre2.Text = chiffre1d
                    Else
                        fenseul1.chiffre1.Text = chiffre1d
                        fenseul1.chiffre2.Text = chiffre2g
                    End If
                    fenseul1.signe1.Text = ":"
                End If
                ' Row 2 is filled only if a left neighbour was found at exactly Left − 30.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenseul1.chiffre3.Text = chiffre3d
                        fenseul1.chiffre4.Text = chiffre1g
                        fenseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenseul1.chiffre3.Text = chiffre3d
                            fenseul1.chiffre4.Text = chiffre1g
                        Else
                            fenseul1.chiffre3.Text = chiffre1g
                            fenseul1.chiffre4.Text = chiffre3d
                        End If
                        fenseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            fenseul1.chiffre3.Text = chiffre3d
                            fenseul1.chiffre4.Text = chiffre1g
                        Else
                            fenseul1.chiffre3.Text = chiffre1g
                            fenseul1.chiffre4.Text = chiffre3d
                        End If
                        fenseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenseul1.chiffre3.Text = chiffre3d
                            fenseul1.chiffre4.Text = chiffre1g
                        Else
                            fenseul1.chiffre3.Text = chiffre1g
                            fenseul1.chiffre4.Text = chiffre3d
                        End If
                        fenseul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only if an upper neighbour was found at Top − 53.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenseul1.chiffre5.Text = chiffre4b
                        fenseul1.chiffre6.Text = chiffre1h
                        fenseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenseul1.chiffre5.Text = chiffre4b
                            fenseul1.chiffre6.Text = chiffre1h
                        Else
                            fenseul1.chiffre5.Text = chiffre1h
                            fenseul1.chiffre6.Text = chiffre4b
                        End If
                        fenseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            fenseul1.chiffre5.Text = chiffre4b
                            fenseul1.chiffre6.Text = chiffre1h
                        Else
                            fenseul1.chiffre5.Text = chiffre1h
                            fenseul1.chiffre6.Text = chiffre4b
                        End If
                        fenseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenseul1.chiffre5.Text = chiffre4b
                            fenseul1.chiffre6.Text = chiffre1h
                        Else
                            fenseul1.chiffre5.Text = chiffre1h
                            fenseul1.chiffre6.Text = chiffre4b
                        End If
                        fenseul1.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled exactly as in attempt 1.
                If trd2 = 0 Then
                    fenseul1.chiffre3.Text = "/"
                    fenseul1.chiffre4.Text = "/"
                    fenseul1.resultat2.Text = "/"
                    fenseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenseul1.chiffre5.Text = "/"
                    fenseul1.chiffre6.Text = "/"
                    fenseul1.resultat3.Text = "/"
                    fenseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenseul1.total.Text = "/"
                    fenseul1.total.Enabled = False
                End If
                ' Operand labels for the rows in use follow the same rule as in attempt 1.
                If chiffremultiple = 1 Then
                    fenseul1.m1.Text = nombrechiffre & " x"
                    fenseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenseul1.m3.Text = nombrechiffre & " x"
                        fenseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenseul1.m5.Text = nombrechiffre & " x"
                        fenseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3, tried only when neither side snap worked: place this piece 53 px under a
        ' placed piece, so that piece's b edge meets this piece's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is ±10 px around ctrl.Top + 53 and ctrl.Left.
                                ' Example: a candidate at Top 100, Left 200 and a drop at Top 147,
                                ' Left 204 give 147 − 100 − 53 = −6 and 4, so the piece moves to
                                ' Top 153, Left 200.
                                If triangle49_6.Top - ctrl.Top - 53 <= 10 And triangle49_6.Top - ctrl.Top - 53 >= -10 And (triangle49_6.Left - ctrl.Left <= 10 And triangle49_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' This value becomes row 1's partner of chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle49_6.Top = ctrl.Top + 53 ' position glissade du triangle 
                                        triangle49_6.Left = ctrl.Left ' position glissade du triangle 
                                        triangle49_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                        triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once the piece sits under another, the piece exactly 30 px to its left is checked on
            ' its d edge, which accepts colours 1 to 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_6.Left - 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                            triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece 30 px to the right is checked on its g edge, which accepts colours 1 and
            ' 4. In this attempt trh3 marks that right-hand neighbour, not one above, so row 3 of
            ' the form holds a side pair.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle49_6.Left + 30 = ctrl3.Left And triangle49_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' Rejection on the right edge undoes attempt 3's snap
                                            ' like the others.
                                            triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
                                            triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap test for attempt 3's final spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_6.Top = ctrl4.Top And triangle49_6.Left = ctrl4.Left And ctrl4.Name <> "triangle49_6" Then
                                    triangle49_6.Enabled = True
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for attempt 3: row 1 is chiffre2b against chiffre1h, row 2 is chiffre3d against
            ' chiffre1g, and row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then
                Dim fenseul1 As New calculseul
                fenseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    fenseul1.chiffre1.Text = chiffre2b
                    fenseul1.chiffre2.Text = chiffre1h
                    fenseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2b = 4 against chiffre1h = 1 gives 4 − 1.
                    If chiffre2b > chiffre1h Then
                        fenseul1.chiffre1.Text = chiffre2b
                        fenseul1.chiffre2.Text = chiffre1h
                    Else
                        fenseul1.chiffre1.Text = chiffre1h
                        fenseul1.chiffre2.Text = chiffre2b
                    End If
                    fenseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        fenseul1.chiffre1.Text = chiffre2b
                        fenseul1.chiffre2.Text = chiffre1h
                    Else
                        fenseul1.chiffre1.Text = chiffre1h
                        fenseul1.chiffre2.Text = chiffre2b
                    End If
                    fenseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenseul1.chiffre1.Text = chiffre2b
                        fenseul1.chiffre2.Text = chiffre1h
                    Else
                        fenseul1.chiffre1.Text = chiffre1h
                        fenseul1.chiffre2.Text = chiffre2b
                    End If
                    fenseul1.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenseul1.chiffre3.Text = chiffre3d
                        fenseul1.chiffre4.Text = chiffre1g
                        fenseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenseul1.chiffre3.Text = chiffre3d
                            fenseul1.chiffre4.Text = chiffre1g
                        Else
                            fenseul1.chiffre3.Text = chiffre1g
                            fenseul1.chiffre4.Text = chiffre3d
                        End If
                        fenseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            fenseul1.chiffre3.Text = chiffre3d
                            fenseul1.chiffre4.Text = chiffre1g
                        Else
                            fenseul1.chiffre3.Text = chiffre1g
                            fenseul1.chiffre4.Text = chiffre3d
                        End If
                        fenseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenseul1.chiffre3.Text = chiffre3d
                            fenseul1.chiffre4.Text = chiffre1g
                        Else
                            fenseul1.chiffre3.Text = chiffre1g
                            fenseul1.chiffre4.Text = chiffre3d
                        End If
                        fenseul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 here holds the right neighbour's g value with this piece's d value, the
                ' same pair that attempt 1 puts in row 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenseul1.chiffre5.Text = chiffre4g
                        fenseul1.chiffre6.Text = chiffre1d
                        fenseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenseul1.chiffre5.Text = chiffre4g
                            fenseul1.chiffre6.Text = chiffre1d
                        Else
                            fenseul1.chiffre5.Text = chiffre1d
                            fenseul1.chiffre6.Text = chiffre4g
                        End If
                        fenseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            fenseul1.chiffre5.Text = chiffre4g
                            fenseul1.chiffre6.Text = chiffre1d
                        Else
                            fenseul1.chiffre5.Text = chiffre1d
                            fenseul1.chiffre6.Text = chiffre4g
                        End If
                        fenseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenseul1.chiffre5.Text = chiffre4g
                            fenseul1.chiffre6.Text = chiffre1d
                        Else
                            fenseul1.chiffre5.Text = chiffre1d
                            fenseul1.chiffre6.Text = chiffre4g
                        End If
                        fenseul1.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled by the same rules as in the other attempts.
                If trd3 = 0 Then
                    fenseul1.chiffre3.Text = "/"
                    fenseul1.chiffre4.Text = "/"
                    fenseul1.resultat2.Text = "/"
                    fenseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenseul1.chiffre5.Text = "/"
                    fenseul1.chiffre6.Text = "/"
                    fenseul1.resultat3.Text = "/"
                    fenseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenseul1.total.Text = "/"
                    fenseul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenseul1.m1.Text = nombrechiffre & " x"
                    fenseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenseul1.m3.Text = nombrechiffre & " x"
                        fenseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenseul1.m5.Text = nombrechiffre & " x"
                        fenseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, for example after a drop too low or too far from every placed piece.
        ' The piece is put back at triangle49_1's position, and Enabled is not changed on this
        ' path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_6.Top = triangle49_1.Top ' position libre triangle d'origine
            triangle49_6.Left = triangle49_1.Left ' position libre triangle d'origine
        End If
        ' Reached with a flag set only when a snap passed every check, since each rejection leaves
        ' through Exit Sub. compteurtriangle counts placed pieces and is shown in the compteur
        ' label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
