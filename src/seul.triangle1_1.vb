' Handles the release of the draggable piece triangle1_1 on Panel1: it either flips to triangle1_2
' on a right click, or tries to snap the piece next to a piece already placed and checks that the
' touching edges agree. Placed pieces are recognised by Enabled = False and by names of the form
' triangle{n}_{k}. For each candidate edge the handler builds a key such as coul12_4d, calls
' couleur_triangle and reads couleur, and calls chiffrage and reads the digit fields. It compares
' these with this piece's own edges. Three placements are tried in order (to the right of an
' anchor, to the left of one, above one), and each is followed by neighbour checks and an overlap
' check. A successful placement opens a calculseul form with one sum per touching edge and raises
' the placed-piece counter; a colour mismatch or an overlap sends the piece back to triangle1_2's
' position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' All work goes through form-level shared fields: the tr flags, the chiffre digits, couleur,
    ''' couleur1, chiffre, operation, chiffremultiple, nombrechiffre and compteurtriangle. couleur
    ''' is read only after couleur_triangle has run on the current couleur1, and a digit is copied
    ''' out right after chiffrage has run on the current chiffre, before the next call can change
    ''' it. Each Exit Sub after the right-click branch leaves the piece at triangle1_2's location
    ''' and skips the counter update at the end.
    ''' </summary>
    Private Sub triangle1_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_1.MouseUpEvent
        ' A right click hides this piece and brings triangle1_2 to the front. The rest of the
        ' handler does not run for triangle1_1.
        If e.button = 2 Then
            triangle1_1.Visible = False
            triangle1_2.Visible = True
            triangle1_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown; any other button apart from the right one
        ' falls through to the placement logic with the drag flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1 to trg3 record which of the three placements succeeded, and the trd and trh flags
        ' record whether a side or lower neighbour was matched for that placement. All start at 0
        ' on every release, so a previous drop cannot leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the digits on this piece's own edges: left (g) 5, right (d) 6, bottom (b) 3.
        ' They are the fixed partners in every sum built below; for example, the left edge pairs
        ' with the right digit of the anchor on its left.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1b = 3


        ' First placement: look for a placed anchor such that this piece sits directly to its
        ' right, 30 pixels further along at the same Top. Only the even suffixes 2, 4 and 6 are
        ' scanned, so triangle1_1 can never be its own anchor.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' A built name such as a = 12, b = 4 gives triangle12_4. Each name is looked up by
                ' walking every control in Panel1, so one scan checks 183 names against the whole
                ' control list.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece that is already placed. The Top limit
                        ' keeps pieces lower than socle1.Top minus one piece height from serving
                        ' as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the word triangle, so triangle12_4 yields
                            ' coul12_4d, the key for the anchor's d edge. couleur_triangle runs
                            ' for every placed candidate, including those outside the snap window.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is plus or minus 10 pixels around (ctrl.Left + 30,
                            ' ctrl.Top). Example: an anchor at Left 100, Top 200 and a drop at
                            ' Left 137, Top 195 give differences of 7 and -5, so the piece snaps
                            ' to Left 130, Top 200.
                            If triangle1_1.Top - ctrl.Top <= 10 And triangle1_1.Top - ctrl.Top >= -10 And triangle1_1.Left - (ctrl.Left + 30) <= 10 And triangle1_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Codes 3 and 4 are accepted for a d edge; in the other scans a g
                                ' edge accepts 2 or 4 and an h edge accepts 1 or 4, so 4 matches
                                ' every edge.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The anchor's d-edge digit is taken from chiffred right after
                                    ' chiffrage runs on this key and is kept in chiffre2d, because
                                    ' later chiffrage calls reuse the shared fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle1_1.Top = ctrl.Top
                                    triangle1_1.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is the same test
                                    ' the later scans apply to other pieces. The loop does not
                                    ' stop here, so if several anchors fall in the window the last
                                    ' one in scan order wins, and later tests use the position
                                    ' already snapped.
                                    triangle1_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A mismatched colour puts the piece back where triangle1_2
                                    ' sits and ends the handler without counting or opening the
                                    ' calculation form.
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour: a placed even-suffix piece exactly 30 pixels to the right at the
        ' same Top now touches this piece's d side, so its g edge must match. Unlike the anchor
        ' search, the position must be exact and there is no socle1 limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The key follows the same pattern for the neighbour's g edge; for
                                ' example, triangle7_2 gives coul7_2g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle1_1.Left + 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing the snap also needs Enabled set back to True,
                                        ' because the anchor step disabled the piece.
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        triangle1_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour: a placed even-suffix piece whose Top is exactly 53 pixels lower at the
        ' same Left. Its h edge must carry 1 or 4, and its digit goes to chiffre4h, which is later
        ' paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle1_1.Top + 53 = ctrl3.Top And triangle1_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' This is the same rollback as in the right-hand check:
                                        ' the piece goes back to triangle1_2's spot and is
                                        ' re-enabled so it can be dragged again.
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        triangle1_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd suffixes 1, 3 and 5: if another placed piece already sits at
        ' exactly this Top and Left, the drop is refused. The name test excludes triangle1_1,
        ' which is itself disabled once snapped and would otherwise always match.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And ctrl4.Name <> "triangle1_1" Then
                                triangle1_1.Enabled = True
                                triangle1_1.Top = triangle1_2.Top
                                triangle1_1.Left = triangle1_2.Left
                                triangle1_1.Enabled = True


                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is shown for each successful first placement, Timer2 is started
        ' and valide is set to 1. Row one always holds the anchor pair, and rows two and three
        ' depend on trd1 and trh1.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = 1
            valide.Text = 1
            ' operation selects the sum: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division, with the signs +, -, x and :. Any other value leaves row one's operands
            ' and sign unset by this handler.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger digit goes first so the expected result is never
                ' negative; for example, chiffre2d = 4 against chiffre1g = 5 gives 5 - 4. Equal
                ' digits take the Else branch, which yields the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int((2 * Rnd()) + 1) is 1 or 2 because Rnd returns a value from 0 up to but not
                ' including 1. It only shuffles the order of the two factors, which leaves the
                ' product unchanged.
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
                ' Division also puts the larger digit first, so 3 and 6 become 6 : 3; nothing here
                ' makes the quotient whole.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's g digit chiffre3g with this piece's right
            ' digit chiffre1d (6), using the same operation rules as row one.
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
            ' Row three pairs the lower neighbour's h digit chiffre4h with this piece's bottom
            ' digit chiffre1b (3).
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
            ' A row without a matched neighbour is filled with "/" and its answer box is disabled,
            ' so only touching edges need an answer. When both extra rows are absent, the total
            ' box is disabled too.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple set to 1, each active row gets multiplier labels made of
            ' nombrechiffre followed by " x"; rows filled with "/" keep their labels as they are.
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
        ' Second placement, tried only when the first found no anchor: the piece snaps to the left
        ' of an anchor at ctrl.Left - 30, so the anchor's g edge faces this piece's right side and
        ' must carry 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is again plus or minus 10 pixels, now around
                                ' (ctrl.Left - 30, ctrl.Top). Example: an anchor at Left 100, Top
                                ' 200 and a drop at Left 64, Top 208 give -6 and 8, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle1_1.Top - ctrl.Top <= 10 And triangle1_1.Top - ctrl.Top >= -10 And triangle1_1.Left - (ctrl.Left - 30) <= 10 And triangle1_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_1.Top = ctrl.Top
                                        triangle1_1.Left = ctrl.Left - 30
                                        triangle1_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side placement and
                                        ' is not reset anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour: a placed piece exactly 30 pixels to the left now touches this
            ' piece's left side, so its d edge must be 3 or 4, and its digit goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_1.Left - 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour for the second placement, with the same exact 53-pixel offset and h
            ' rule. It shares chiffre4h with the first placement, since at most one placement can
            ' succeed per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle1_1.Top + 53 = ctrl3.Top And triangle1_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap refusal as after the first placement; it runs inside the
            ' trg1 = 0 branch whether or not trg2 was set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And ctrl4.Name <> "triangle1_1" Then
                                    triangle1_1.Enabled = True
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    triangle1_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form setup matches the first placement, but row one pairs the anchor's g digit
            ' chiffre2g with chiffre1d.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = 1
                valide.Text = 1
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 against chiffre1d = 6 gives 7 - 6; with chiffre2g = 2
                    ' the row becomes 6 - 2.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row two here uses the left neighbour, so the pair is chiffre3d with this piece's
                ' left digit chiffre1g (5).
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' This is the same "/" filling as in the first placement, keyed on trd2 and trh2.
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
        ' Third placement, tried only when neither side placement succeeded: the piece snaps above
        ' an anchor, 53 pixels higher at the same Left. The anchor's h edge faces this piece's
        ' bottom, so it must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The + 53 moves the target to ctrl.Top - 53. Example: an anchor
                                ' at Top 200, Left 100 and a drop at Top 150, Left 96 give 150 -
                                ' 200 + 53 = 3 and -4, both inside the window, so the piece snaps
                                ' to Top 147, Left 100.
                                If triangle1_1.Top - ctrl.Top + 53 <= 10 And triangle1_1.Top - ctrl.Top + 53 >= -10 And triangle1_1.Left - ctrl.Left <= 10 And triangle1_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle1_1.Top = ctrl.Top - 53
                                        triangle1_1.Left = ctrl.Left
                                        triangle1_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours for the third placement: a piece exactly 30 pixels to the left must
            ' have d colour 3 or 4, and the following scan handles the right side with g colour 2
            ' or 4. Both set trd3, so either side switches on row two.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_1.Left - 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand side neighbour for the third placement, at exactly Left + 30 and the same
            ' Top; a match stores chiffre3g and sets the shared trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle1_1.Left + 30 = ctrl3.Left And triangle1_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap refusal again, run inside the branch for the third placement whether or not
            ' trg3 was set.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And ctrl4.Name <> "triangle1_1" Then
                                    triangle1_1.Enabled = True
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    triangle1_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the lower anchor's h digit chiffre2h with this piece's bottom digit
            ' chiffre1b (3), and row two pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = 1
                valide.Text = 1
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 8 against chiffre1b = 3 gives 8 - 3 under subtraction,
                    ' and 3 - 8 is never offered.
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Row three follows the same pattern as in the other placements and is keyed on
                ' trh3.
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
                ' The "/" filling here is keyed on trd3 and trh3.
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

        ' No anchor matched any of the three windows, so the piece is returned to triangle1_2's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_1.Top = triangle1_2.Top
            triangle1_1.Left = triangle1_2.Left
        End If
        ' The counter rises once per accepted placement and is shown in compteur. Refused drops
        ' have already left through Exit Sub and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
