' Handles the release of the draggable triangle piece triangle59_5 on Panel1. It tries to snap the
' piece beside or above a piece already placed, checks that the touching edges carry compatible
' colours, and on success opens a calculseul form with one arithmetic exercise per matching edge.
' Placement is tried in a fixed order (to the right of a piece, then to its left, then above it),
' and each later attempt runs only if the earlier ones found no anchor. Each attempt scans every
' control named triangleN_M, passes a "coul…" key to couleur_triangle and reads couleur, then
' passes the same key to chiffrage and reads the edge number from chiffred, chiffreg or chiffreh.
' A colour mismatch or an overlap with an odd-numbered placed piece returns the piece to
' triangle59_2's position and ends the handler before any form is shown or the counter rises.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle59_5, and e.button gives which button.
    ''' Button 2 is handled as a swap, and any other value goes on to the placement logic. All
    ''' results are left in form state (position, Enabled, flag variables, the counter) and in the
    ''' calculseul form it may open; nothing is returned.
    ''' </summary>
    Private Sub triangle59_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_5.MouseUpEvent

        ' A right-button release swaps this control for triangle59_6 and stops, so none of the
        ' placement checks run and triangle59_5's position and flags are left as they were.
        If e.button = 2 Then
            triangle59_5.Visible = False
            triangle59_6.Visible = True
            ' BringToFront raises triangle59_6 above the other controls in Panel1, so the newly
            ' shown piece is not hidden under pieces already placed.
            triangle59_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears the drag flag; a release with any button value other than 1
        ' or 2 still runs the placement below while _mouseDown keeps its value.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The trg, trd and trh flags record, for each placement scenario (1 right, 2 left, 3
        ' above), whether the anchor piece, a second side neighbour and a piece below were found.
        ' They must be zeroed on every release, because later branches test them with = 0 to
        ' decide which scenario to try and which exercise rows to blank.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge numbers of this piece on its g, d and b sides. Each exercise pairs one of
        ' these with the number read from the neighbour edge it touches; for example, chiffre1g =
        ' 3 is paired with the anchor's d-side number when the piece sits to its right.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 1

        ' Scenario 1 anchor search: every name triangleA_B with A from 1 to 61 and B in 2, 4 or 6
        ' is built and looked up by name in Panel1.Controls. Only even-suffixed pieces can serve
        ' as anchors, and a name with no matching control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only when it is disabled, which marks a placed piece,
                        ' and when its Top lies above socle1.Top minus one piece height, as
                        ' measured by triangle1_1.Height.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The colour key is "coul", then everything after the eight letters of
                            ' "triangle", then a side letter: triangle12_4 gives Mid = "12_4" and
                            ' couleur1 = "coul12_4d". couleur_triangle is called with that key
                            ' already set, and its answer is read from couleur just after.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' Snap tolerance: the piece must be within 10 pixels, vertically and
                            ' horizontally, of the slot 30 pixels to the right of the candidate.
                            ' For example, a candidate at Left 100, Top 200 gives the slot Left
                            ' 130; a drop at Left 137, Top 195 has differences 7 and -5, so it is
                            ' accepted and moved to exactly (130, 200).
                            If triangle59_5.Top - ctrl.Top <= 10 And triangle59_5.Top - ctrl.Top >= -10 And triangle59_5.Left - (ctrl.Left + 30) <= 10 And triangle59_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 on the anchor's d side accept a
                                ' neighbour on its right; any other code rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    ' chiffrage reads the key placed in chiffre and leaves the
                                    ' d-side number in chiffred, which is copied at once into
                                    ' chiffre2d, the variable the exercise form reads later.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_5.Top = ctrl.Top
                                    triangle59_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same test this
                                    ' handler applies to other pieces, and the exact Top and Left
                                    ' just set are what the equality checks below compare against.
                                    triangle59_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle59_2's
                                    ' position and ends the handler, so no exercise form is opened
                                    ' and the counter is not changed. Enabled is not touched in
                                    ' this branch.
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Scenario 1 right neighbour: with the piece snapped, a placed piece whose Left is exactly
        ' 30 more and whose Top is equal touches this piece's d side with its own g side. Exact
        ' equality is enough because placed pieces were moved to exact offsets.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                If triangle59_5.Left + 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then
                                    ' The g side of the right neighbour must carry colour 2 or 4.
                                    ' Otherwise the snap is undone, Enabled is restored so the
                                    ' piece can be dragged again, and the handler ends.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffreg is copied into chiffre3g for the second
                                        ' exercise row, and trd1 = 1 later makes that row appear.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        triangle59_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Scenario 1 bottom neighbour: a placed piece with the same Left and a Top exactly 53
        ' greater sits directly below, and its h side is matched against this piece's b side. Any
        ' of colours 1 to 4 is accepted; other codes undo the snap as above.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                If triangle59_5.Top + 53 = ctrl3.Top And triangle59_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        triangle59_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over odd-suffixed names (B = 1, 3 or 5): if a placed odd piece already
        ' occupies exactly this piece's Top and Left, the piece is sent home, re-enabled, and the
        ' handler stops. The name test excludes triangle59_5 itself, which falls in this range and
        ' is disabled once snapped, so it would otherwise always match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then
                                triangle59_5.Enabled = True
                                triangle59_5.Top = triangle59_2.Top
                                triangle59_5.Left = triangle59_2.Left
                                triangle59_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful scenario 1 snap opens a new calculseul form and fills up to three exercise
        ' rows: row 1 from chiffre2d and chiffre1g, row 2 from chiffre3g and chiffre1d when trd1 =
        ' 1, and row 3 from chiffre4h and chiffre1b when trh1 = 1. Timer2 is started and valide is
        ' set to show 1 at the same moment.
        If trg1 = 1 Then
            Dim calcultriangle As New calculseul
            calcultriangle.Show()
            Timer2.Enabled = True
            ' Assigning the integer 1 to Text stores the string "1" through Visual Basic's
            ' implicit conversion.
            valide.Text = 1
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the numbers and sign of this row unset.
            If operation = 1 Then
                calcultriangle.chiffre1.Text = chiffre2d
                calcultriangle.chiffre2.Text = chiffre1g
                calcultriangle.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. chiffre2d = 5 and chiffre1g = 3 gives "5 - 3", while chiffre2d = 2
                ' gives "3 - 2". Equal numbers take the Else branch, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If
                calcultriangle.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2. A value of 1 keeps the neighbour's
                ' number first and 2 puts this piece's number first, mixing the order of the
                ' factors.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If
                calcultriangle.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair like subtraction, larger number first, so 3 and 9 give
                ' "9 : 3".
                If chiffre2d > chiffre1g Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If
                calcultriangle.signe1.Text = ":"
            End If
            ' Row 2 repeats the row 1 rules for the right neighbour, pairing its g-side number
            ' chiffre3g with this piece's d-side number chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcultriangle.chiffre3.Text = chiffre3g
                    calcultriangle.chiffre4.Text = chiffre1d
                    calcultriangle.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If
                    calcultriangle.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If
                    calcultriangle.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If
                    calcultriangle.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the bottom neighbour's h-side number chiffre4h with this piece's b-side
            ' number chiffre1b, under the same sign and ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcultriangle.chiffre5.Text = chiffre4h
                    calcultriangle.chiffre6.Text = chiffre1b
                    calcultriangle.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcultriangle.chiffre5.Text = chiffre4h
                        calcultriangle.chiffre6.Text = chiffre1b
                    Else
                        calcultriangle.chiffre5.Text = chiffre1b
                        calcultriangle.chiffre6.Text = chiffre4h
                    End If
                    calcultriangle.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcultriangle.chiffre5.Text = chiffre4h
                        calcultriangle.chiffre6.Text = chiffre1b
                    Else
                        calcultriangle.chiffre5.Text = chiffre1b
                        calcultriangle.chiffre6.Text = chiffre4h
                    End If
                    calcultriangle.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcultriangle.chiffre5.Text = chiffre4h
                        calcultriangle.chiffre6.Text = chiffre1b
                    Else
                        calcultriangle.chiffre5.Text = chiffre1b
                        calcultriangle.chiffre6.Text = chiffre4h
                    End If
                    calcultriangle.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour gets "/" for both numbers and the result, and its result box
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcultriangle.chiffre3.Text = "/"
                calcultriangle.chiffre4.Text = "/"
                calcultriangle.resultat2.Text = "/"
                calcultriangle.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calcultriangle.chiffre5.Text = "/"
                calcultriangle.chiffre6.Text = "/"
                calcultriangle.resultat3.Text = "/"
                calcultriangle.resultat3.Enabled = False
            End If
            ' The total box is blanked and disabled only when neither extra row exists, leaving
            ' row 1 as the whole exercise; with at least one extra row the total stays open.
            If trd1 = 0 And trh1 = 0 Then
                calcultriangle.total.Text = "/"
                calcultriangle.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets its two multiplier labels set to
            ' nombrechiffre followed by " x". m1 and m2 belong to row 1 and are always set; m3 to
            ' m6 are set only for rows that exist.
            If chiffremultiple = 1 Then
                calcultriangle.m1.Text = nombrechiffre & " x"
                calcultriangle.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcultriangle.m3.Text = nombrechiffre & " x"
                    calcultriangle.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcultriangle.m5.Text = nombrechiffre & " x"
                    calcultriangle.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Scenario 2 runs only when no right-side anchor was found. The piece is tried in the slot
        ' 30 pixels to the left of an even-suffixed placed piece, with the same ±10 pixel
        ' tolerance, and the anchor's g side must carry colour 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                If triangle59_5.Top - ctrl.Top <= 10 And triangle59_5.Top - ctrl.Top >= -10 And triangle59_5.Left - (ctrl.Left - 30) <= 10 And triangle59_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_5.Top = ctrl.Top
                                        triangle59_5.Left = ctrl.Left - 30
                                        triangle59_5.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 is set only in this scenario, marking that
                                        ' the snap was to the left of the anchor.
                                        gauche = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Scenario 2 left neighbour: a placed piece exactly 30 pixels to the left on the same
            ' row touches this piece with its d side, which must be colour 3 or 4; its number is
            ' kept in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle59_5.Left - 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Scenario 2 bottom neighbour works like scenario 1's: a placed piece 53 pixels lower
            ' at the same Left, with colours 1 to 4 accepted and the number kept in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    If triangle59_5.Top + 53 = ctrl3.Top And triangle59_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same odd-suffix overlap check as in scenario 1, run after the neighbour checks
            ' and before the form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then
                                    triangle59_5.Enabled = True
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    triangle59_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Scenario 2 form: row 1 pairs the anchor's g-side number chiffre2g with this piece's
            ' d-side number chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs
            ' chiffre4h with chiffre1b. The sign, ordering and "/" rules are the same as in
            ' scenario 1.
            If trg2 = 1 Then
                Dim calcultriangle As New calculseul
                calcultriangle.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcultriangle.chiffre1.Text = chiffre2g
                    calcultriangle.chiffre2.Text = chiffre1d
                    calcultriangle.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 4 and chiffre1d = 9 fail this test, so row 1 reads
                    ' "9 - 4".
                    If chiffre2g > chiffre1d Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g
                    End If
                    calcultriangle.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g
                    End If
                    calcultriangle.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g
                    End If
                    calcultriangle.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcultriangle.chiffre3.Text = chiffre3d
                        calcultriangle.chiffre4.Text = chiffre1g
                        calcultriangle.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcultriangle.chiffre5.Text = chiffre4h
                        calcultriangle.chiffre6.Text = chiffre1b
                        calcultriangle.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcultriangle.chiffre5.Text = chiffre4h
                            calcultriangle.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle.chiffre5.Text = chiffre1b
                            calcultriangle.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcultriangle.chiffre5.Text = chiffre4h
                            calcultriangle.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle.chiffre5.Text = chiffre1b
                            calcultriangle.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcultriangle.chiffre5.Text = chiffre4h
                            calcultriangle.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle.chiffre5.Text = chiffre1b
                            calcultriangle.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle.signe3.Text = ":"
                    End If
                End If
                ' As in scenario 1, missing rows are blanked with "/" and their result boxes
                ' disabled.
                If trd2 = 0 Then
                    calcultriangle.chiffre3.Text = "/"
                    calcultriangle.chiffre4.Text = "/"
                    calcultriangle.resultat2.Text = "/"
                    calcultriangle.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcultriangle.chiffre5.Text = "/"
                    calcultriangle.chiffre6.Text = "/"
                    calcultriangle.resultat3.Text = "/"
                    calcultriangle.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcultriangle.total.Text = "/"
                    calcultriangle.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcultriangle.m1.Text = nombrechiffre & " x"
                    calcultriangle.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcultriangle.m3.Text = nombrechiffre & " x"
                        calcultriangle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcultriangle.m5.Text = nombrechiffre & " x"
                        calcultriangle.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Scenario 3 runs only when neither side snap worked. The piece is tried directly above an
        ' even-suffixed placed piece and matched against that piece's h side, with any of colours
        ' 1 to 4 accepted.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                ' The vertical test requires the piece to be within 10 pixels of
                                ' the candidate's Top minus 53, the slot one row above. A
                                ' candidate at Top 300 wants Top 247, so a drop at 252 gives 252 -
                                ' 300 + 53 = 5 and is accepted; the piece is then moved to exactly
                                ' 247 and to the candidate's Left.
                                If triangle59_5.Top - ctrl.Top + 53 <= 10 And triangle59_5.Top - ctrl.Top + 53 >= -10 And triangle59_5.Left - (ctrl.Left) <= 10 And triangle59_5.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle59_5.Top = ctrl.Top - 53
                                        triangle59_5.Left = ctrl.Left
                                        triangle59_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Scenario 3 left neighbour: a placed piece exactly 30 pixels to the left on the new
            ' row must show colour 3 or 4 on its d side; its number is kept in chiffre3d and the
            ' flag is trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle59_5.Left - 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Scenario 3 right-side check: a placed piece exactly 30 pixels to the right on the
            ' same row must show colour 2 or 4 on its g side. Otherwise the snap is undone and the
            ' piece re-enabled.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If triangle59_5.Left + 30 = ctrl3.Left And triangle59_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The odd-suffix overlap check again, as in the other scenarios.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> "triangle59_5" Then
                                    triangle59_5.Enabled = True
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    triangle59_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Scenario 3 form: row 1 pairs the h-side number chiffre2h of the piece below with
            ' this piece's b-side number chiffre1b, and row 2 uses chiffre3d with chiffre1g when
            ' trd3 = 1.
            If trg3 = 1 Then
                Dim calcultriangle As New calculseul
                calcultriangle.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calcultriangle.chiffre1.Text = chiffre2h
                    calcultriangle.chiffre2.Text = chiffre1b
                    calcultriangle.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcultriangle.chiffre1.Text = chiffre2h
                        calcultriangle.chiffre2.Text = chiffre1b
                    Else
                        calcultriangle.chiffre1.Text = chiffre1b
                        calcultriangle.chiffre2.Text = chiffre2h
                    End If
                    calcultriangle.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcultriangle.chiffre1.Text = chiffre2h
                        calcultriangle.chiffre2.Text = chiffre1b
                    Else
                        calcultriangle.chiffre1.Text = chiffre1b
                        calcultriangle.chiffre2.Text = chiffre2h
                    End If
                    calcultriangle.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcultriangle.chiffre1.Text = chiffre2h
                        calcultriangle.chiffre2.Text = chiffre1b
                    Else
                        calcultriangle.chiffre1.Text = chiffre1b
                        calcultriangle.chiffre2.Text = chiffre2h
                    End If
                    calcultriangle.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcultriangle.chiffre3.Text = chiffre3d
                        calcultriangle.chiffre4.Text = chiffre1g
                        calcultriangle.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If
                        calcultriangle.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcultriangle.chiffre5.Text = chiffre4h
                        calcultriangle.chiffre6.Text = chiffre1b
                        calcultriangle.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcultriangle.chiffre5.Text = chiffre4h
                            calcultriangle.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle.chiffre5.Text = chiffre1b
                            calcultriangle.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcultriangle.chiffre5.Text = chiffre4h
                            calcultriangle.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle.chiffre5.Text = chiffre1b
                            calcultriangle.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcultriangle.chiffre5.Text = chiffre4h
                            calcultriangle.chiffre6.Text = chiffre1b
                        Else
                            calcultriangle.chiffre5.Text = chiffre1b
                            calcultriangle.chiffre6.Text = chiffre4h
                        End If
                        calcultriangle.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get the same "/" placeholders and disabled result
                ' boxes.
                If trd3 = 0 Then
                    calcultriangle.chiffre3.Text = "/"
                    calcultriangle.chiffre4.Text = "/"
                    calcultriangle.resultat2.Text = "/"
                    calcultriangle.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcultriangle.chiffre5.Text = "/"
                    calcultriangle.chiffre6.Text = "/"
                    calcultriangle.resultat3.Text = "/"
                    calcultriangle.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcultriangle.total.Text = "/"
                    calcultriangle.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcultriangle.m1.Text = nombrechiffre & " x"
                    calcultriangle.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcultriangle.m3.Text = nombrechiffre & " x"
                        calcultriangle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcultriangle.m5.Text = nombrechiffre & " x"
                        calcultriangle.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Reaching here means no Exit Sub fired, so any scenario that snapped counts as one placed
        ' piece: compteurtriangle rises by one and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop near no anchor leaves every trg flag at 0 and returns the piece to triangle59_2's
        ' position. Enabled was never cleared in that case, so the piece stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_5.Top = triangle59_2.Top
            triangle59_5.Left = triangle59_2.Left
        End If

    End Sub

End Class
