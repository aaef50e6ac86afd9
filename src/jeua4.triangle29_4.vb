' Handles a mouse button release on the draggable triangle piece triangle29_4 in Panel1. A release
' with button value 2 swaps the piece for triangle29_5. Any other release tries to snap the piece
' next to an already placed odd-numbered triangle (the anchor), in three attempts tried in order:
' to the anchor's right, to its left, then below it. Each successful snap also tests the two other
' neighbours of the new slot. Form-level fields carry data between these steps: couleur1 and
' chiffre are set before couleur_triangle and chiffrage, the tr* flags record which edges matched,
' and the chiffre* fields hold edge numbers. A placement that holds opens a calculseul form with
' one arithmetic pair per matched edge and raises the placed-piece counter; otherwise the piece
' goes back to triangle29_1's position.
Imports System.Drawing.SystemIcons


Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole placement sequence in one pass. Every rejection exits early, so calculseul is
    ''' never shown and the counter is never raised for a rejected drop.
    ''' </summary>
    Private Sub triangle29_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_4.MouseUpEvent
        ' A button value of 2 replaces this piece with triangle29_5 and skips placement entirely.
        ' BringToFront keeps the replacement drawn above any overlapping controls in Panel1.
        If e.button = 2 Then
            triangle29_4.Visible = False
            triangle29_5.Visible = True
            triangle29_5.BringToFront()
            Exit Sub
        End If

        ' Only button value 1 clears _mouseDown. Any other value except 2 still goes through the
        ' placement logic below with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These are shared fields, not locals, so each release must clear them first; otherwise a
        ' match from an earlier drop would make this drop look connected. In each trgN/trdN/trhN
        ' group, trgN marks attempt N's snap and trdN and trhN mark its two extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the edge numbers of this piece: 3 on its g side, 7 on its d side and 3 on its
        ' h side. Each is paired with the facing edge number of a neighbour when the calculseul
        ' form is filled.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1h = 3


        ' First attempt: the piece goes to the right of an anchor. Anchors are the 183 names
        ' triangle1_1 to triangle61_5 with an odd second index, and each name is compared with
        ' every control in Panel1. triangle29_4 has an even index, so it can never be its own
        ' anchor.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed. The Top test allows
                        ' snapping only while the dragged piece is higher than socle1's top by at
                        ' least one triangle1_1 height.
                        If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-character "triangle" prefix. For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d". couleur is tested right after couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is plus or minus 10 pixels on both axes around the
                            ' anchor's Top and its Left + 30. Example: anchor at Top 100, Left
                            ' 200, piece at Top 108, Left 235. The differences are 8 and 5, so the
                            ' piece snaps to Top 100, Left 230.
                            If triangle29_4.Top - ctrl.Top <= 10 And triangle29_4.Top - ctrl.Top >= -10 And triangle29_4.Left - (ctrl.Left + 30) <= 10 And triangle29_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' For an anchor's d edge, couleur 3 or 4 is accepted. The g checks
                                ' accept 2 or 4 and the b checks accept 1 or 4, so a value of 4
                                ' passes on every edge.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre names the same anchor edge as couleur1. chiffred is
                                    ' read right after chiffrage and kept as chiffre2d, the
                                    ' anchor's number on the edge this piece now touches.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is required because the
                                    ' neighbour and overlap checks below use exact equality, not
                                    ' the 10-pixel window.
                                    triangle29_4.Top = ctrl.Top
                                    triangle29_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The later rejection
                                    ' branches set Enabled back to True when they undo the
                                    ' placement.
                                    triangle29_4.Enabled = False
                                    ' The scan is not stopped here. The remaining anchors are
                                    ' compared against the snapped coordinates, and another anchor
                                    ' within range would snap the piece again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1

                                Else
                                    ' An anchor in range with the wrong couleur sends the piece
                                    ' back to triangle29_1's position. Exit Sub skips the other
                                    ' attempts, the calculseul form and the counter.
                                    triangle29_4.Top = triangle29_1.top
                                    triangle29_4.Left = triangle29_1.left

                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next

            Next

        Next

        ' With the piece snapped, this looks for a placed triangle directly to its right: exactly
        ' 30 pixels further left-to-right at the same Top. That triangle's g edge is the one
        ' facing the piece.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle29_4.Left + 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then


                                    ' A matching g edge supplies chiffre3g, which later pairs with
                                    ' this piece's d value chiffre1d on the second row of the
                                    ' form.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.top
                                        triangle29_4.Left = triangle29_1.left
                                        triangle29_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a placed triangle exactly 53 pixels above at the same Left. That
        ' triangle's b edge faces this piece's h edge, and its number goes to chiffre4b.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The vertical spacing between stacked rows is 53 pixels, the same
                                ' offset that the third attempt uses to snap below an anchor.
                                If triangle29_4.Top - 53 = ctrl3.Top And triangle29_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle29_4.Top = triangle29_1.top
                                        triangle29_4.Left = triangle29_1.left
                                        triangle29_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' Overlap guard: a placed even-indexed triangle (second index 2, 4 or 6) at exactly the
        ' same Top and Left means the slot is taken. The guard runs whether or not the first
        ' attempt snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle29_4 is itself in this
                            ' even-indexed set and, once snapped and disabled, would otherwise
                            ' match its own position.
                            If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then

                                ' The piece is re-enabled and moved back, so a slot already
                                ' holding another piece is refused even when the edge numbers
                                ' matched.
                                triangle29_4.Enabled = True
                                triangle29_4.Top = triangle29_1.top
                                triangle29_4.Left = triangle29_1.left
                                triangle29_4.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' The exercise form is built only after every check has passed. Each successful drop
        ' creates a new calculseul instance.
        If trg1 = 1 Then

            Dim c1 As New calculseul

            ' The form is shown before its labels are filled; the label assignments below still
            ' apply to the open instance.
            c1.Show()
            ' Row 1 pairs the anchor's d number chiffre2d with this piece's g number chiffre1g.
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For any other
            ' value, the row keeps whatever the form shows by default.
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater under > goes first. Example:
                ' chiffre2d 5 and chiffre1g 3 give "5 - 3". On a tie, the Else branch puts
                ' chiffre1g first, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d

                End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with about even odds. The result only decides which factor is written
                ' first; Randomize reseeds before every draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, so the value comparing greater
                ' becomes the left operand of ":".
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d

                End If
                c1.signe1.Text = ":"
            End If


            ' Row 2 exists only when the right-hand neighbour matched. It pairs that neighbour's g
            ' number chiffre3g with this piece's d number chiffre1d, using the same sign and
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g

                    End If
                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g

                    End If
                    c1.signe2.Text = ":"
                End If

            End If

            ' Row 3 exists only when the triangle above matched. It pairs its b number chiffre4b
            ' with this piece's h number chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4b
                    c1.chiffre6.Text = chiffre1h
                    c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b

                    End If
                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b

                    End If
                    c1.signe3.Text = ":"
                End If

            End If

            ' A missing row is shown as "/" in both operands and its result box. Disabling
            ' resultat2 stops the user from answering a row that has no operation.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If


            ' The same treatment applies to row 3 when no triangle sits directly above the snapped
            ' slot.
            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If


            ' total is disabled only when both extra rows are missing. With at least one extra
            ' row, the total stays available.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets the prefix nombrechiffre & " x".
            ' m1 and m2 are always prefixed because row 1 always exists at this point; m3 to m6
            ' are prefixed only for rows that were filled.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"

                End If


            End If

        End If


        ' Second attempt, reached only when the first did not snap: the piece goes to the left of
        ' an anchor, at ctrl.Left - 30. The anchor's g edge is the one facing this piece.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: anchor at Top 100, Left 200, piece at Top 95, Left 176.
                                ' Then 176 - 170 = 6 and 95 - 100 = -5, so the piece snaps to Top
                                ' 100, Left 170.
                                If triangle29_4.Top - ctrl.Top <= 10 And triangle29_4.Top - ctrl.Top >= -10 And triangle29_4.Left - (ctrl.Left - 30) <= 10 And triangle29_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's g number. It pairs with
                                        ' this piece's d value chiffre1d, mirroring the first
                                        ' attempt where the anchor's d number met this piece's g
                                        ' value.
                                        chiffre2g = chiffreg
                                        triangle29_4.Top = ctrl.Top
                                        triangle29_4.Left = ctrl.Left - 30
                                        triangle29_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        ' The rejection mirrors the first attempt: the piece is
                                        ' moved back but not re-enabled, because it has not been
                                        ' disabled yet.
                                        triangle29_4.Top = triangle29_1.top
                                        triangle29_4.Left = triangle29_1.left

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
            ' This checks the slot's left-hand neighbour: exactly 30 pixels less Left at the same
            ' Top. That neighbour's d edge faces this piece's g edge, and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle29_4.Left - 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.top
                                            triangle29_4.Left = triangle29_1.left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This checks the triangle exactly 53 pixels above, as in the first attempt. It writes
            ' the same chiffre4b field, which is safe because only one attempt can snap per
            ' release.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle29_4.Top - 53 = ctrl3.Top And triangle29_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.top
                                            triangle29_4.Left = triangle29_1.left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard as after the first attempt, repeated so a left-side
            ' placement onto an occupied slot is also refused.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then

                                    triangle29_4.Enabled = True
                                    triangle29_4.Top = triangle29_1.top
                                    triangle29_4.Left = triangle29_1.left
                                    triangle29_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' The form rows pair the anchor's g number chiffre2g with chiffre1d, the left
            ' neighbour's chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim c2 As New calculseul

                c2.Show()
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g

                    End If
                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g

                    End If
                    c2.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d

                        End If
                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d

                        End If
                        c2.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4b
                        c2.chiffre6.Text = chiffre1h
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b

                        End If
                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b

                        End If
                        c2.signe3.Text = ":"
                    End If


                End If


                ' Rows without a matching neighbour are marked "/" and disabled, as in the first
                ' attempt's form.
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If


                ' The nombrechiffre prefix rule is the same as for the first form.
                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If


        ' Third attempt, reached only when neither side placement snapped: the piece goes directly
        ' below an anchor, at ctrl.Top + 53 with the same Left. The anchor's b edge meets this
        ' piece's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle29_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: anchor at Top 100, Left 200, piece at Top 160, Left
                                ' 204. Then 160 - 100 - 53 = 7 and 204 - 200 = 4, both within 10,
                                ' so the piece snaps to Top 153, Left 200.
                                If triangle29_4.Top - ctrl.Top - 53 <= 10 And triangle29_4.Top - ctrl.Top - 53 >= -10 And (triangle29_4.Left - ctrl.Left <= 10 And triangle29_4.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle29_4.Top = ctrl.Top + 53
                                        triangle29_4.Left = ctrl.Left
                                        triangle29_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle29_4.Top = triangle29_1.top
                                        triangle29_4.Left = triangle29_1.left

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Below an anchor, the slot's left-hand neighbour is exactly 30 pixels less Left at
            ' the same Top. Its d number goes to chiffre3d and faces this piece's g edge.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle29_4.Left - 30 = ctrl2.Left And triangle29_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.top
                                            triangle29_4.Left = triangle29_1.left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand neighbour is exactly 30 pixels more Left at the same Top. Its g
            ' number goes to chiffre4g and faces this piece's d edge. No triangle-above check is
            ' made here because the anchor occupies that position.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle29_4.Left + 30 = ctrl3.Left And triangle29_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle29_4.Top = triangle29_1.top
                                            triangle29_4.Left = triangle29_1.left
                                            triangle29_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the overlap guard once more, so a below-anchor placement onto an occupied
            ' slot is undone before any form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle29_4.Top = ctrl4.Top And triangle29_4.Left = ctrl4.Left And ctrl4.Name <> "triangle29_4" Then

                                    triangle29_4.Enabled = True
                                    triangle29_4.Top = triangle29_1.top
                                    triangle29_4.Left = triangle29_1.left
                                    triangle29_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Here row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and
            ' row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim c3 As New calculseul

                c3.Show()
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2b
                    c3.chiffre2.Text = chiffre1h
                    c3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b

                    End If
                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b

                    End If
                    c3.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d

                        End If
                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d

                        End If
                        c3.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4g
                        c3.chiffre6.Text = chiffre1d
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g

                        End If
                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g

                        End If
                        c3.signe3.Text = ":"
                    End If

                End If


                ' Missing rows are shown as "/" and disabled, using the same rule as the other two
                ' forms.
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If
        End If

        ' No attempt snapped, so the piece returns to triangle29_1's position. Enabled is
        ' untouched because nothing disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle29_4.Top = triangle29_1.top
            triangle29_4.Left = triangle29_1.left
        End If

        ' A successful placement raises compteurtriangle by one, and compteur displays the new
        ' count. Every rejection path exits before reaching this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
