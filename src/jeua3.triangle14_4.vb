' Handles the release of the draggable piece triangle14_4 on Panel1 by trying to snap it beside a
' piece that is already placed, checking that the touching edges match, and on success opening a
' calculseul window with one arithmetic row per matched edge. Three placements are tried in order:
' to the right of an anchor, to its left, then below it. Each later attempt runs only if the
' earlier ones found no snap. Placed pieces are found by their triangleN_M names and by Enabled =
' False. Edge codes and numbers are read through couleur_triangle and chiffrage, after the key
' strings couleur1 and chiffre have been set. Any mismatch or overlap sends the piece back to
' triangle14_1's position and exits, while a complete success adds one to compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every neighbour test below relies on placed pieces having Enabled = False, so a piece that
    ''' is still enabled is invisible to all scans. That includes triangle14_4 itself until it has
    ''' been snapped.
    ''' </summary>
    Private Sub triangle14_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_4.MouseUpEvent
        ' Button 2 only swaps the visible control to triangle14_5. The placement checks below do not
        ' run after a right release.
        If e.button = 2 Then
            triangle14_4.Visible = False
            triangle14_5.Visible = True
            ' BringToFront puts triangle14_5 above the other controls on the panel, so it is drawn
            ' over pieces that share its position.
            triangle14_5.BringToFront()
            Return
        End If
        ' A release of any button other than 1 or 2 skips this line, leaves _mouseDown unchanged,
        ' and still goes through the placement checks.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are reset on every release so that results from an earlier drop cannot
        ' leak into this one. trgN marks a snap in attempt N. trdN and trhN mark the two extra
        ' matching neighbours found after that snap.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers: 6 for g, 6 for d and 9 for h. They become the
        ' second operand next to a neighbour's number in each calculator row.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1h = 9

        ' The first attempt scans odd suffixes 1, 3 and 5 for a = 1 to 61, which is 183 names, so
        ' the even-suffixed triangle14_4 can never match itself here. Each name is found by a full
        ' linear pass over Panel1.Controls.
        For a = 1 To 61 'boucle qui balaie les triangles

            For b = 1 To 5 Step 2 'boucle qui balaie les triangles

                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then

                        ' Only placed (disabled) pieces act as anchors, and only while
                        ' triangle14_4 is higher than socle1.Top minus one triangle1_1 height. A
                        ' drop lower than that fails the same test in all three attempts and ends
                        ' in the reset near the end of the handler.
                        If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 removes the 8-letter "triangle" prefix, and the
                            ' length 12 simply takes the rest. For example, "triangle12_3" gives
                            ' "12_3", so couleur1 becomes "coul12_3d". couleur is read right after
                            ' couleur_triangle, so couleur1 has to be set before that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is a ±10 px window around the target point (ctrl.Left + 30,
                            ' ctrl.Top). Example: an anchor at Left 100, Top 200 and a piece at
                            ' Left 138, Top 193 give differences 138 - 130 = 8 and 193 - 200 = -7.
                            ' Both are inside the window, so the piece snaps to Left 130, Top 200.
                            ' At Left 141 the difference is 11 and this anchor is ignored.
                            If triangle14_4.Top - ctrl.Top <= 10 And triangle14_4.Top - ctrl.Top >= -10 And triangle14_4.Left - (ctrl.Left + 30) <= 10 And triangle14_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only edge codes 3 or 4 are accepted here. Any other code from an
                                ' anchor inside the window rejects the drop: the piece goes back
                                ' to triangle14_1 and the handler exits without touching Enabled,
                                ' the counter or any calculator.
                                If couleur = 3 Or couleur = 4 Then


                                    ' chiffre is set to the same key string as couleur1. chiffred
                                    ' is read immediately after chiffrage, so this assignment has
                                    ' to come before the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to exact coordinates. The neighbour
                                    ' tests below compare with "=", so they only work after this
                                    ' exact placement.
                                    triangle14_4.Top = ctrl.Top
                                    triangle14_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so scans made for
                                    ' other pieces will treat it as an anchor.
                                    triangle14_4.Enabled = False
                                    ' The scan does not stop here. A later anchor whose window
                                    ' also contains the new position is still tested and can move
                                    ' the piece again or reject it.
                                    trg1 = 1
                                Else
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    Return
                                End If

                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' The right-hand neighbour must sit exactly at Left + 30 on the same Top, which works
        ' because the snap set exact coordinates. Its "g" code must be 1 or 4. If no such piece
        ' exists, trd1 simply stays 0.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality example: after a snap to Left 130, Top 200, only
                                ' a placed piece at exactly Left 160, Top 200 counts. One at Left
                                ' 161 is ignored rather than rejected.
                                If triangle14_4.Left + 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection happens after the snap, so Enabled is set
                                        ' back to True below. That undoes the placement, and the
                                        ' piece no longer counts as an anchor in the Enabled =
                                        ' False scans.
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        triangle14_4.Enabled = True
                                        Return
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If


        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece directly above must sit at Top - 53 with the same
                                ' Left. For example, a piece at Top 253 looks for an anchor at Top
                                ' 200. Its "b" code must be 2 or 4, and its number goes into
                                ' chiffre4b.
                                If triangle14_4.Top - 53 = ctrl3.Top And triangle14_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        triangle14_4.Enabled = True
                                        Return
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If


        ' The overlap check runs even when no snap happened. Any placed piece with an even suffix
        ' 2, 4 or 6 at exactly the same position cancels the drop. The name test excludes
        ' triangle14_4, which after snapping and disabling would otherwise always match itself.
        For h = 1 To 61 'boucle qui balaie les triangles

            For i = 2 To 6 Step 2 'boucle qui balaie les triangles


                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And ctrl4.Name <> "triangle14_4" Then

                                triangle14_4.Enabled = True

                                triangle14_4.Top = triangle14_1.Top
                                triangle14_4.Left = triangle14_1.Left
                                triangle14_4.Enabled = True
                                Return

                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' The calculator opens only after every check has passed, so a rejected drop never opens
        ' one. Each successful drop creates its own calculseul. Show is non-modal, so the fields
        ' below are filled after the window is already visible.
        If trg1 = 1 Then 'calcul trg


            Dim Calc As New calculseul

            Calc.Show()

            ' Row 1 pairs the neighbour's number chiffre2d with this piece's chiffre1g, and
            ' operation 1 to 4 chooses the sign. Any other value of operation leaves row 1's texts
            ' as calculseul created them.
            If operation = 1 Then

                Calc.chiffre1.Text = CType(chiffre2d, String)
                Calc.chiffre2.Text = CType(chiffre1g, String)

                Calc.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' For "-" and ":" the larger number goes first. Example: chiffre2d 4 and chiffre1g
                ' 6 give 4 > 6 false, so the row shows 6 - 4. Equal values take the Else branch
                ' and show the same digits either way.
                If chiffre2d > chiffre1g Then
                    Calc.chiffre1.Text = CType(chiffre2d, String)
                    Calc.chiffre2.Text = CType(chiffre1g, String)
                Else
                    Calc.chiffre1.Text = CType(chiffre1g, String)
                    Calc.chiffre2.Text = CType(chiffre2d, String)
                End If

                Calc.signe1.Text = "-"


            ElseIf operation = 3 Then


                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is either 1 or 2. Example:
                ' 0.3 gives Int(1.6) = 1, putting the neighbour's number first, and 0.8 gives
                ' Int(2.6) = 2, putting this piece's number first. Randomize reseeds before each
                ' draw, and mul is a shared field that each draw overwrites.
                Randomize()
                mul = CType(Int((2 * Rnd()) + 1), Integer)


                If mul = 1 Then
                    Calc.chiffre1.Text = CType(chiffre2d, String)
                    Calc.chiffre2.Text = CType(chiffre1g, String)
                Else
                    Calc.chiffre1.Text = CType(chiffre1g, String)
                    Calc.chiffre2.Text = CType(chiffre2d, String)

                End If

                Calc.signe1.Text = "x"


            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    Calc.chiffre1.Text = CType(chiffre2d, String)
                    Calc.chiffre2.Text = CType(chiffre1g, String)
                Else
                    Calc.chiffre1.Text = CType(chiffre1g, String)
                    Calc.chiffre2.Text = CType(chiffre2d, String)

                End If

                Calc.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d, using the same ordering rules as
            ' row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    Calc.chiffre3.Text = CType(chiffre3g, String)
                    Calc.chiffre4.Text = CType(chiffre1d, String)

                    Calc.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        Calc.chiffre3.Text = CType(chiffre3g, String)
                        Calc.chiffre4.Text = CType(chiffre1d, String)
                    Else
                        Calc.chiffre3.Text = CType(chiffre1d, String)
                        Calc.chiffre4.Text = CType(chiffre3g, String)
                    End If

                    Calc.signe2.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = CType(Int((2 * Rnd()) + 1), Integer)

                    If mul = 1 Then
                        Calc.chiffre3.Text = CType(chiffre3g, String)
                        Calc.chiffre4.Text = CType(chiffre1d, String)
                    Else
                        Calc.chiffre3.Text = CType(chiffre1d, String)
                        Calc.chiffre4.Text = CType(chiffre3g, String)

                    End If

                    Calc.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        Calc.chiffre3.Text = CType(chiffre3g, String)
                        Calc.chiffre4.Text = CType(chiffre1d, String)
                    Else
                        Calc.chiffre3.Text = CType(chiffre1d, String)
                        Calc.chiffre4.Text = CType(chiffre3g, String)

                    End If

                    Calc.signe2.Text = ":"
                End If
            End If



            ' Row 3 is filled only when the piece above matched. It pairs chiffre4b with this
            ' piece's chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then

                    Calc.chiffre5.Text = CType(chiffre4b, String)
                    Calc.chiffre6.Text = CType(chiffre1h, String)

                    Calc.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        Calc.chiffre5.Text = CType(chiffre4b, String)
                        Calc.chiffre6.Text = CType(chiffre1h, String)
                    Else
                        Calc.chiffre5.Text = CType(chiffre1h, String)
                        Calc.chiffre6.Text = CType(chiffre4b, String)
                    End If

                    Calc.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = CType(Int((2 * Rnd()) + 1), Integer)


                    If mul = 1 Then
                        Calc.chiffre5.Text = CType(chiffre4b, String)
                        Calc.chiffre6.Text = CType(chiffre1h, String)
                    Else
                        Calc.chiffre5.Text = CType(chiffre1h, String)
                        Calc.chiffre6.Text = CType(chiffre4b, String)

                    End If

                    Calc.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        Calc.chiffre5.Text = CType(chiffre4b, String)
                        Calc.chiffre6.Text = CType(chiffre1h, String)
                    Else
                        Calc.chiffre5.Text = CType(chiffre1h, String)
                        Calc.chiffre6.Text = CType(chiffre4b, String)

                    End If

                    Calc.signe3.Text = ":"
                End If
            End If


            ' A row with no matched neighbour gets "/" placeholders, and its result box is
            ' disabled so that nothing can be entered there.
            If trd1 = 0 Then
                Calc.chiffre3.Text = "/"
                Calc.chiffre4.Text = "/"
                Calc.resultat2.Text = "/"
                Calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Calc.chiffre5.Text = "/"
                Calc.chiffre6.Text = "/"
                Calc.resultat3.Text = "/"
                Calc.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both optional rows are missing, leaving row 1 as
            ' the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                Calc.total.Text = "/"
                Calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x".
            ' m1 and m2 are always set, and the other labels only for rows that matched.
            If chiffremultiple = 1 Then
                Calc.m1.Text = CType(nombrechiffre, String) & " x"
                Calc.m2.Text = CType(nombrechiffre, String) & " x"
                If trd1 = 1 Then
                    Calc.m3.Text = CType(nombrechiffre, String) & " x"
                    Calc.m4.Text = CType(nombrechiffre, String) & " x"
                End If
                If trh1 = 1 Then
                    Calc.m5.Text = CType(nombrechiffre, String) & " x"
                    Calc.m6.Text = CType(nombrechiffre, String) & " x"
                End If
            End If
        End If


        ' The second attempt runs only if the first did not snap. It mirrors the first, placing
        ' the piece to the anchor's left at ctrl.Left - 30 and reading the anchor's "g" code,
        ' which must be 1 or 4.
        If trg1 = 0 Then

            '*********************************
            For a = 1 To 61 'boucle qui balaie les triangles

                For b = 1 To 5 Step 2 'boucle qui balaie les triangles

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Window example: an anchor at Left 100 gives target Left 70. A
                                ' piece at Left 64 gives 64 - 70 = -6, which is inside ±10, so it
                                ' snaps to Left 70 on the anchor's Top.
                                If triangle14_4.Top - ctrl.Top <= 10 And triangle14_4.Top - ctrl.Top >= -10 And triangle14_4.Left - (ctrl.Left - 30) <= 10 And triangle14_4.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_4.Top = ctrl.Top
                                        triangle14_4.Left = ctrl.Left - 30
                                        triangle14_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. This handler neither
                                        ' reads it nor resets it on later drops.
                                        gauche = 1
                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        Return
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next


            ' The left-hand neighbour must sit exactly at Left - 30 on the same Top, with a "d"
            ' code of 3 or 4. Its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle14_4.Left - 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same check for a piece directly above as in attempt 1, but it sets trh2.
            ' It writes chiffre4b, the same field attempt 1 uses.
            If trg2 = 1 Then
                For f = 1 To 61 'boucle qui balaie les triangles
                    For g = 1 To 5 Step 2 'boucle qui balaie les triangles


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle14_4.Top - 53 = ctrl3.Top And triangle14_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' This repeats the even-suffix overlap check for the left placement. It runs even when
            ' attempt 2 did not snap.
            For h = 1 To 61 'boucle qui balaie les triangles

                For i = 2 To 6 Step 2 'boucle qui balaie les triangles

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And ctrl4.Name <> "triangle14_4" Then

                                    triangle14_4.Enabled = True

                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    triangle14_4.Enabled = True
                                    Return


                                End If

                            End If

                        End If
                    Next
                Next
            Next


            ' Calc2's rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
            ' with chiffre1h. The pairs are ordered the same way as in Calc.
            If trg2 = 1 Then 'lancement du calcul trg

                Dim Calc2 As New calculseul

                Calc2.Show()

                If operation = 1 Then

                    Calc2.chiffre1.Text = CType(chiffre2g, String)
                    Calc2.chiffre2.Text = CType(chiffre1d, String)

                    Calc2.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        Calc2.chiffre1.Text = CType(chiffre2g, String)
                        Calc2.chiffre2.Text = CType(chiffre1d, String)
                    Else
                        Calc2.chiffre1.Text = CType(chiffre1d, String)
                        Calc2.chiffre2.Text = CType(chiffre2g, String)
                    End If

                    Calc2.signe1.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()
                    mul = CType(Int((2 * Rnd()) + 1), Integer)

                    If mul = 1 Then
                        Calc2.chiffre1.Text = CType(chiffre2g, String)
                        Calc2.chiffre2.Text = CType(chiffre1d, String)
                    Else
                        Calc2.chiffre1.Text = CType(chiffre1d, String)
                        Calc2.chiffre2.Text = CType(chiffre2g, String)

                    End If

                    Calc2.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        Calc2.chiffre1.Text = CType(chiffre2g, String)
                        Calc2.chiffre2.Text = CType(chiffre1d, String)
                    Else
                        Calc2.chiffre1.Text = CType(chiffre1d, String)
                        Calc2.chiffre2.Text = CType(chiffre2g, String)

                    End If

                    Calc2.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        Calc2.chiffre3.Text = CType(chiffre3d, String)
                        Calc2.chiffre4.Text = CType(chiffre1g, String)

                        Calc2.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Calc2.chiffre3.Text = CType(chiffre3d, String)
                            Calc2.chiffre4.Text = CType(chiffre1g, String)
                        Else
                            Calc2.chiffre3.Text = CType(chiffre1g, String)
                            Calc2.chiffre4.Text = CType(chiffre3d, String)
                        End If

                        Calc2.signe2.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = CType(Int((2 * Rnd()) + 1), Integer)

                        If mul = 1 Then
                            Calc2.chiffre3.Text = CType(chiffre3d, String)
                            Calc2.chiffre4.Text = CType(chiffre1g, String)
                        Else
                            Calc2.chiffre3.Text = CType(chiffre1g, String)
                            Calc2.chiffre4.Text = CType(chiffre3d, String)

                        End If

                        Calc2.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            Calc2.chiffre3.Text = CType(chiffre3d, String)
                            Calc2.chiffre4.Text = CType(chiffre1g, String)
                        Else
                            Calc2.chiffre3.Text = CType(chiffre1g, String)
                            Calc2.chiffre4.Text = CType(chiffre3d, String)

                        End If

                        Calc2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        Calc2.chiffre5.Text = CType(chiffre4b, String)
                        Calc2.chiffre6.Text = CType(chiffre1h, String)

                        Calc2.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            Calc2.chiffre5.Text = CType(chiffre4b, String)
                            Calc2.chiffre6.Text = CType(chiffre1h, String)
                        Else
                            Calc2.chiffre5.Text = CType(chiffre1h, String)
                            Calc2.chiffre6.Text = CType(chiffre4b, String)
                        End If

                        Calc2.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CType(Int((2 * Rnd()) + 1), Integer)

                        If mul = 1 Then
                            Calc2.chiffre5.Text = CType(chiffre4b, String)
                            Calc2.chiffre6.Text = CType(chiffre1h, String)
                        Else
                            Calc2.chiffre5.Text = CType(chiffre1h, String)
                            Calc2.chiffre6.Text = CType(chiffre4b, String)

                        End If

                        Calc2.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            Calc2.chiffre5.Text = CType(chiffre4b, String)
                            Calc2.chiffre6.Text = CType(chiffre1h, String)
                        Else
                            Calc2.chiffre5.Text = CType(chiffre1h, String)
                            Calc2.chiffre6.Text = CType(chiffre4b, String)

                        End If

                        Calc2.signe3.Text = ":"
                    End If
                End If


                If trd2 = 0 Then
                    Calc2.chiffre3.Text = "/"
                    Calc2.chiffre4.Text = "/"
                    Calc2.resultat2.Text = "/"
                    Calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Calc2.chiffre5.Text = "/"
                    Calc2.chiffre6.Text = "/"
                    Calc2.resultat3.Text = "/"
                    Calc2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Calc2.total.Text = "/"
                    Calc2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Calc2.m1.Text = CType(nombrechiffre, String) & " x"
                    Calc2.m2.Text = CType(nombrechiffre, String) & " x"
                    If trd2 = 1 Then
                        Calc2.m3.Text = CType(nombrechiffre, String) & " x"
                        Calc2.m4.Text = CType(nombrechiffre, String) & " x"
                    End If
                    If trh2 = 1 Then
                        Calc2.m5.Text = CType(nombrechiffre, String) & " x"
                        Calc2.m6.Text = CType(nombrechiffre, String) & " x"
                    End If
                End If
            End If

        End If


        '***************************Triangle bas******************************************** 

        If trg1 = 0 And trg2 = 0 Then

            ' The third attempt runs only when neither side placement snapped. It places the piece
            ' below an anchor and reads the anchor's "b" code, which must be 2 or 4.
            For a = 1 To 61 'boucle qui balaie les triangles

                For b = 1 To 5 Step 2 'boucle qui balaie les triangles


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: an anchor at Top 200, Left 100 and a piece at Top 258,
                                ' Left 95 give 258 - 200 - 53 = 5 and 95 - 100 = -5. Both are
                                ' inside ±10, so the piece snaps to Top 253, Left 100.
                                If triangle14_4.Top - ctrl.Top - 53 <= 10 And triangle14_4.Top - ctrl.Top - 53 >= -10 And triangle14_4.Left - ctrl.Left <= 10 And triangle14_4.Left - ctrl.Left >= -10 Then


                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle14_4.Top = ctrl.Top + 53
                                        triangle14_4.Left = ctrl.Left
                                        triangle14_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        Return
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' After a snap below, the left-hand neighbour at exactly Left - 30 must have a "d"
            ' code of 3 or 4. Its number becomes chiffre3d and it sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle14_4.Left - 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' The right-hand neighbour at exactly Left + 30 must have a "g" code of 1 or 4. Its
            ' number becomes chiffre4g and it sets trh3. No piece above is checked in this
            ' attempt.
            If trg3 = 1 Then
                For f = 1 To 61 'boucle qui balaie les triangles
                    For g = 1 To 5 Step 2 'boucle qui balaie les triangles


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle14_4.Left + 30 = ctrl3.Left And triangle14_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' This is the same even-suffix overlap check, run for the placement below an anchor.
            For h = 1 To 61 'boucle qui balaie les triangles

                For i = 2 To 6 Step 2 'boucle qui balaie les triangles


                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And ctrl4.Name <> "triangle14_4" Then

                                    triangle14_4.Enabled = True

                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    triangle14_4.Enabled = True
                                    Return

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Calc3's rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then 'lancement calcul trg


                Dim Calc3 As New calculseul

                Calc3.Show()

                If operation = 1 Then

                    Calc3.chiffre1.Text = CType(chiffre2b, String)
                    Calc3.chiffre2.Text = CType(chiffre1h, String)

                    Calc3.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        Calc3.chiffre1.Text = CType(chiffre2b, String)
                        Calc3.chiffre2.Text = CType(chiffre1h, String)
                    Else
                        Calc3.chiffre1.Text = CType(chiffre1h, String)
                        Calc3.chiffre2.Text = CType(chiffre2b, String)
                    End If

                    Calc3.signe1.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()
                    mul = CType(Int((2 * Rnd()) + 1), Integer)

                    If mul = 1 Then
                        Calc3.chiffre1.Text = CType(chiffre2b, String)
                        Calc3.chiffre2.Text = CType(chiffre1h, String)
                    Else
                        Calc3.chiffre1.Text = CType(chiffre1h, String)
                        Calc3.chiffre2.Text = CType(chiffre2b, String)

                    End If

                    Calc3.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        Calc3.chiffre1.Text = CType(chiffre2b, String)
                        Calc3.chiffre2.Text = CType(chiffre1h, String)
                    Else
                        Calc3.chiffre1.Text = CType(chiffre1h, String)
                        Calc3.chiffre2.Text = CType(chiffre2b, String)

                    End If

                    Calc3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        Calc3.chiffre3.Text = CType(chiffre3d, String)
                        Calc3.chiffre4.Text = CType(chiffre1g, String)

                        Calc3.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Calc3.chiffre3.Text = CType(chiffre3d, String)
                            Calc3.chiffre4.Text = CType(chiffre1g, String)
                        Else
                            Calc3.chiffre3.Text = CType(chiffre1g, String)
                            Calc3.chiffre4.Text = CType(chiffre3d, String)
                        End If

                        Calc3.signe2.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = CType(Int((2 * Rnd()) + 1), Integer)

                        If mul = 1 Then
                            Calc3.chiffre3.Text = CType(chiffre3d, String)
                            Calc3.chiffre4.Text = CType(chiffre1g, String)
                        Else
                            Calc3.chiffre3.Text = CType(chiffre1g, String)
                            Calc3.chiffre4.Text = CType(chiffre3d, String)

                        End If

                        Calc3.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            Calc3.chiffre3.Text = CType(chiffre3d, String)
                            Calc3.chiffre4.Text = CType(chiffre1g, String)
                        Else
                            Calc3.chiffre3.Text = CType(chiffre1g, String)
                            Calc3.chiffre4.Text = CType(chiffre3d, String)

                        End If

                        Calc3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        Calc3.chiffre5.Text = CType(chiffre4g, String)
                        Calc3.chiffre6.Text = CType(chiffre1d, String)

                        Calc3.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            Calc3.chiffre5.Text = CType(chiffre4g, String)
                            Calc3.chiffre6.Text = CType(chiffre1d, String)
                        Else
                            Calc3.chiffre5.Text = CType(chiffre1d, String)
                            Calc3.chiffre6.Text = CType(chiffre4g, String)
                        End If

                        Calc3.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CType(Int((2 * Rnd()) + 1), Integer)

                        If mul = 1 Then
                            Calc3.chiffre5.Text = CType(chiffre4g, String)
                            Calc3.chiffre6.Text = CType(chiffre1d, String)
                        Else
                            Calc3.chiffre5.Text = CType(chiffre1d, String)
                            Calc3.chiffre6.Text = CType(chiffre4g, String)

                        End If

                        Calc3.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            Calc3.chiffre5.Text = CType(chiffre4g, String)
                            Calc3.chiffre6.Text = CType(chiffre1d, String)
                        Else
                            Calc3.chiffre5.Text = CType(chiffre1d, String)
                            Calc3.chiffre6.Text = CType(chiffre4g, String)

                        End If

                        Calc3.signe3.Text = ":"
                    End If
                End If


                ' This uses the same placeholder rule as Calc: a missing row shows "/" and its
                ' result box is disabled.
                If trd3 = 0 Then

                    Calc3.chiffre3.Text = "/"
                    Calc3.chiffre4.Text = "/"
                    Calc3.resultat2.Text = "/"
                    Calc3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    Calc3.chiffre5.Text = "/"
                    Calc3.chiffre6.Text = "/"
                    Calc3.resultat3.Text = "/"
                    Calc3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    Calc3.total.Text = "/"
                    Calc3.total.Enabled = False

                End If

                ' Labels get the nombrechiffre prefix on the same conditions as in the other two
                ' calculators.
                If chiffremultiple = 1 Then
                    Calc3.m1.Text = CType(nombrechiffre, String) & " x"
                    Calc3.m2.Text = CType(nombrechiffre, String) & " x"
                    If trd3 = 1 Then
                        Calc3.m3.Text = CType(nombrechiffre, String) & " x"
                        Calc3.m4.Text = CType(nombrechiffre, String) & " x"
                    End If
                    If trh3 = 1 Then
                        Calc3.m5.Text = CType(nombrechiffre, String) & " x"
                        Calc3.m6.Text = CType(nombrechiffre, String) & " x"
                    End If
                End If

            End If
        End If

        '**********************************Fin triangle bas****************************


        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'pour remettre les triangles des gestes incorrects/
            ' This point is reached only when no attempt snapped. The piece returns to
            ' triangle14_1's position and Enabled is left unchanged.
            triangle14_4.Top = triangle14_1.Top
            triangle14_4.Left = triangle14_1.Left
        End If

        '********************* COMPTEUR DE CREATIONS ************

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter goes up by one per accepted drop. Rejected drops return before reaching
            ' this point, so they are never counted.
            compteurtriangle = compteurtriangle + 1

            compteur.Text = CType(compteurtriangle, String)

        End If

    End Sub


End Class
