' Handles the release of the draggable piece triangle31_4 on Panel1. It tries to snap the piece
' beside or under a piece already placed, meaning a disabled control named triangle<n>_<1|3|5>,
' and accepts the joint only when the colour code read for the touching edge allows it. It then
' checks the piece's other two edges for further exact neighbours. Three placements are tried in
' order (right of, left of, then below a placed piece), and a success blocks the later ones; a
' colour mismatch on a joint in range, or an overlap with a placed even-suffixed piece, sends the
' piece back to triangle31_1's position and ends the handler. Each edge lookup sets a "coul…" key,
' calls couleur_triangle() and reads couleur, and each accepted edge calls chiffrage() to fetch
' that neighbour's number. On success a new calculseul form is shown with one row per matched
' edge, arranged for the current operation, and the placed-piece counter grows by one.
Partial Public Class seul
    Inherits Form


    Private Sub triangle31_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_4.MouseUpEvent
        ' Right button hides this piece and shows triangle31_5 at the front. The handler leaves
        ' here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle31_4.Visible = False
            triangle31_5.Visible = True
            triangle31_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button besides 2 falls through with
        ' _mouseDown unchanged and still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine match flags restart at 0 on every release. The digit names the placement path:
        ' 1 is to the right of a placed piece, 2 is to its left, 3 is below it. trg marks the snap
        ' itself, and trd/trh mark the two extra neighbours found after it. The later blocks and
        ' the final counter test read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own edge numbers: 2 on its left edge (g), 2 on its right edge (d),
        ' and 8 on the edge that meets a piece sitting 53 pixels above it (h). Each is paired with
        ' the number read from the neighbour edge it touches.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1h = 8
        ' First placement looks for a placed piece whose right side this piece can join. Only odd
        ' suffixes 1, 3 and 5 are scanned, so triangle31_4, with its even suffix, is never its own
        ' candidate. For each name the whole Panel1.Controls collection is walked, giving 61 × 3
        ' passes per release.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control counts as placed only while it is disabled. The second test
                        ' allows snapping only while the piece's Top is higher than socle1's top
                        ' by at least triangle1_1's height; with, say, socle1.Top = 500 and a
                        ' height of 53, Top must be under 447.
                        If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d"; the length 12 simply takes the
                            ' rest of the short name. The suffix d selects the candidate's right
                            ' edge, the one this piece would touch. couleur1 is set just before
                            ' couleur_triangle() and couleur is read after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 pixels around the slot 30 pixels right of the
                            ' candidate. Example: a candidate at Top 100, Left 200 gives target
                            ' Left 230. A drop at Top 106, Left 222 has offsets 6 and −8, so it
                            ' matches. Left 245 (offset 15) does not match, and the scan moves on.
                            If (triangle31_4.Top - ctrl.Top) <= 10 And (triangle31_4.Top - ctrl.Top) >= -10 And (triangle31_4.Left - (ctrl.Left + 30)) <= 10 And (triangle31_4.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Colour codes 3 or 4 accept a right-edge joint. Across this
                                ' handler, 4 is accepted on every edge, and otherwise each edge
                                ' takes one code: 1 for b, 2 for g, 3 for d.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre carries the same edge key into chiffrage(), and the
                                    ' chiffred read afterwards is kept as chiffre2d. It is later
                                    ' shown against this piece's left number chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the exact slot coordinates. The neighbour
                                    ' checks below rely on this, since they compare positions with
                                    ' = rather than a window. Disabling the piece marks it as
                                    ' placed.
                                    triangle31_4.Top = ctrl.Top
                                    triangle31_4.Left = ctrl.Left + 30
                                    triangle31_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour on a joint in range sends the piece back to
                                    ' triangle31_1's position and ends the handler. No other
                                    ' placement is tried and the counter is not increased.
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-neighbour check runs only after a successful snap. A placed piece exactly 30
        ' pixels to the right on the same row must offer a left edge (g) with code 2 or 4. Having
        ' no such neighbour is fine; trd1 simply stays 0.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only placed pieces are tested. Unlike the snap search, there is no
                            ' base-height condition here.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact comparison, with no window. Only a neighbour already
                                ' snapped to the precise slot counts, which holds because every
                                ' snap copies exact coordinates.
                                If (triangle31_4.Left + 30) = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                    ' The chiffreg read after chiffrage() is kept as chiffre3g and
                                    ' paired with the piece's right number chiffre1d in the second
                                    ' row of the calculation.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clashing neighbour undoes the snap: the piece returns
                                        ' to the start position and is re-enabled so it can be
                                        ' dragged again. trg1 keeps its value, but Exit Sub means
                                        ' no form is shown and the counter is unchanged.
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        triangle31_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper-neighbour check. A placed piece exactly 53 pixels higher at the same Left must
        ' offer its b edge with code 1 or 4. Its number, chiffre4b, is later paired with
        ' chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece above must sit exactly 53 pixels higher with the same
                                ' Left; no tolerance applies.
                                If (triangle31_4.Top - 53) = ctrl3.Top And triangle31_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        triangle31_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, run whether or not a snap happened. Even-suffixed pieces (2, 4, 6) are
        ' looked up, and any placed one sitting exactly on this piece's coordinates, other than
        ' this piece, makes the drop invalid.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test matters because triangle31_4 is itself disabled once
                            ' snapped and would otherwise match its own position. Even-suffixed
                            ' pieces are only tested for overlap, never joined as neighbours.
                            If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                ' The piece returns to triangle31_1's position, enabled again, and
                                ' the handler ends before any form or counter update.
                                triangle31_4.Enabled = True
                                triangle31_4.Top = triangle31_1.Top
                                triangle31_4.Left = triangle31_1.Left
                                triangle31_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A successful right-side snap fills a calculseul form with one row per matched edge.
        If trg1 = 1 Then
            ' calculseul2 is a fresh local instance, so each successful drop opens its own window,
            ' and the handler holds no reference to it once it ends.
            Dim calculseul2 As New calculseul
            calculseul2.Show()
            ' Timer2 starts and valide is set to "1" as soon as the form is shown, before any row
            ' is filled and whatever the operation.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign. For + the neighbour's number is written first and the
            ' piece's own number second, with no reordering.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For − the larger number goes first. With chiffre2d = 3 and chiffre1g = 2 the row
                ' reads 3 − 2; with chiffre2d = 1 it reads 2 − 1. On a tie the else branch writes
                ' the same figures.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2, because Rnd returns values from 0 up to but not
                ' including 1. Randomize reseeds before each draw, and the result only decides
                ' which factor is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If

            ' The second row appears only when a right-hand neighbour was found. It pairs that
            ' neighbour's left number chiffre3g with the piece's right number chiffre1d, using the
            ' same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' For + the neighbour's number again comes first.
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If

            ' The third row appears only when a piece above was found. It pairs chiffre4b with
            ' chiffre1h under the same ordering rules.
            If trh1 = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' For a missing neighbour, the operand and result boxes show "/" and the result box is
            ' disabled, so only rows for matched edges can take an answer.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            ' The same blanking applies to the third row when no piece above was found.
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' With no extra neighbour at all, the total box is also disabled. With one or two
            ' extra rows, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a filled row gets an m label of
            ' nombrechiffre followed by " x". m3–m6 are filled only for rows that exist, so "/"
            ' rows keep their labels as they were.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' The second placement is tried only if the right-side snap did not happen. It uses the
        ' same scan, now for a slot 30 pixels to the left of a placed piece, joined through the
        ' candidate's left edge (g).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same placed-and-above-the-base condition as the first
                            ' placement.
                            If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 window, centred on ctrl.Left − 30. Example: a candidate
                                ' at Left 200 gives target 170. A drop at Left 178 (offset 8)
                                ' matches, and the piece is moved to exactly 170.
                                If (triangle31_4.Top - ctrl.Top) <= 10 And (triangle31_4.Top - ctrl.Top) >= -10 And (triangle31_4.Left - (ctrl.Left - 30)) <= 10 And (triangle31_4.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' A left-edge joint needs code 2 or 4. Its number goes to
                                    ' chiffre2g and is paired with the piece's right number
                                    ' chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle31_4.Top = ctrl.Top
                                        triangle31_4.Left = ctrl.Left - 30
                                        triangle31_4.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 records that the piece was placed by the
                                        ' left-side path; of the three placements, only this one
                                        ' sets it.
                                        gauche = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        ' As in the first placement, a wrong colour in range ends
                                        ' the handler, so the below-placement is not tried either.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour to the left of the snapped piece: exactly 30 pixels left and same Top,
            ' through its right edge (d) with code 3 or 4. Its number, chiffre3d, pairs with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This is an exact match on the slot 30 pixels to the left,
                                    ' mirroring the +30 test of the first placement.
                                    If (triangle31_4.Left - 30) = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece above is checked at Top − 53 and the same Left, through its b edge with
            ' code 1 or 4. This is the same test as in the first placement, stored in chiffre4b
            ' and flagged in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' This needs an exact 53-pixel vertical offset and equal Left,
                                    ' like the first path.
                                    If (triangle31_4.Top - 53) = ctrl3.Top And triangle31_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated for this path, with the same self-exclusion by name.
            ' It runs even if the left-side snap did not happen.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                    triangle31_4.Enabled = True
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    triangle31_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form filling mirrors the first placement with the pairs swapped left to right:
            ' chiffre2g with chiffre1d, then chiffre3d with chiffre1g, then chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first applies for − as before. chiffre2g = 5 and chiffre1d = 2 give 5
                    ' − 2, and chiffre2g = 1 gives 2 − 1.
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' The second row appears only when a left-hand neighbour was found after the
                ' left-side snap.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The third row appears only when a piece above was found after the left-side
                ' snap.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Unmatched rows again show "/" with disabled result boxes, keyed on trd2 and
                ' trh2.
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
                ' m labels are filled as in the first path, for the first row and for each row
                ' this path matched.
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
        ' The third placement is tried only if neither side placement happened. The piece is hung
        ' 53 pixels below a placed piece and joined through that piece's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same placed-and-above-the-base condition as the other
                            ' placements.
                            If ctrl.Enabled = False And triangle31_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window of ±10 around Top = ctrl.Top + 53 and Left = ctrl.Left.
                                ' Example: a candidate at Top 100, Left 200 and a drop at Top 160,
                                ' Left 195 give offsets 7 and −5, so the piece snaps to Top 153,
                                ' Left 200.
                                If (triangle31_4.Top - ctrl.Top - 53) <= 10 And (triangle31_4.Top - ctrl.Top - 53) >= -10 And (triangle31_4.Left - ctrl.Left) <= 10 And (triangle31_4.Left - ctrl.Left) >= -10 Then
                                    ' The b edge accepts code 1 or 4. The number is kept as
                                    ' chiffre2b and paired with the piece's own chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap copies exact coordinates, 53 pixels below the
                                        ' candidate, which the side-neighbour checks then compare
                                        ' with =.
                                        triangle31_4.Top = ctrl.Top + 53
                                        triangle31_4.Left = ctrl.Left
                                        triangle31_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle31_4.Top = triangle31_1.Top
                                        triangle31_4.Left = triangle31_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbours of the hung piece, first on the left: at Left − 30 through its d edge
            ' (code 3 or 4), stored in chiffre3d and flagged in trd3, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This is an exact same-row match 30 pixels to the left.
                                    If (triangle31_4.Left - 30) = ctrl2.Left And triangle31_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour at Left + 30, through its g edge (code 2 or 4), stored in chiffre4g.
            ' On this path trh3 marks a right-hand neighbour, not a piece above, and the third row
            ' pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' This is an exact same-row match 30 pixels to the right.
                                    If (triangle31_4.Left + 30) = ctrl3.Left And triangle31_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle31_4.Top = triangle31_1.Top
                                            triangle31_4.Left = triangle31_1.Left
                                            triangle31_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated for the below-placement, with the same exclusion of
            ' the piece's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_4.Top = ctrl4.Top And triangle31_4.Left = ctrl4.Left And ctrl4.Name <> "triangle31_4" Then
                                    triangle31_4.Enabled = True
                                    triangle31_4.Top = triangle31_1.Top
                                    triangle31_4.Left = triangle31_1.Left
                                    triangle31_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the below-placement: chiffre2b with chiffre1h first, then the left
            ' neighbour's chiffre3d with chiffre1g, then the right neighbour's chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' For + the upper piece's number comes first, then this piece's chiffre1h.
                    calculseul2.chiffre1.Text = chiffre2b
                    calculseul2.chiffre2.Text = chiffre1h
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' The second row appears only when a left-hand neighbour of the hung piece was
                ' found.
                If trd3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' The third row appears only when a right-hand neighbour of the hung piece was
                ' found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4g
                        calculseul2.chiffre6.Text = chiffre1d
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' trd3 and trh3 decide which rows become "/", and whether total is disabled.
                If trd3 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' m labels follow the same rule as the other paths, using trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no placement succeeded because no candidate was within range on any path, the piece
        ' returns to triangle31_1's position. Paths that failed a colour or overlap test have
        ' already exited and never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle31_4.Top = triangle31_1.Top
            triangle31_4.Left = triangle31_1.Left
        End If
        ' At most one of the three snap flags can be 1 here, since each later placement runs only
        ' when the earlier ones failed. compteurtriangle is therefore raised once per successful
        ' release and shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
