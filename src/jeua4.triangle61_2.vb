' Handles the release of the draggable piece triangle61_2 on Panel1. A right click swaps it for
' triangle61_3. Any other button tries to lock it against an already placed odd-numbered piece,
' first to that piece's right, then to its left, then below it. Each attempt snaps within 10
' pixels, checks the couleur of the touching side through couleur_triangle, reads that side's
' number through chiffrage, and then looks for exactly aligned neighbours on the other two sides.
' A successful placement opens a calculseul form with one row per touching side and raises
' compteurtriangle; a mismatch or overlap sends the piece back to triangle61_1's position. Data
' passes through form fields: Couleur1 and chiffre are set before each helper call, and couleur,
' chiffred, chiffreg or chiffreb are read right after it.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The three placement attempts exclude one another. Attempt 2 runs only if attempt 1 set no
    ''' trg flag, and attempt 3 only if neither earlier one did. The first anchor found decides
    ''' which chiffre fields and which calculation form are used.
    ''' </summary>
    Private Sub triangle61_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_2.MouseUpEvent

        ' Button 2 is the right mouse button. It swaps the visible piece for triangle61_3. The rest
        ' of the handler does not work.
        If e.button = 2 Then

            ' The piece is brought to the front so it draws above neighbouring controls on the
            ' panel.
            triangle61_2.Visible = False
            triangle61_3.Visible = True
            triangle61_3.BringToFront()
            ' Leaving here means nothing is placed, checked or counted for a right click.
            Exit Sub

        End If
        ' Only the left button clears _mouseDown. Any other button apart from the right one leaves
        ' it unchanged but still runs the placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' trg1, trg2 and trg3 record which attempt found an anchor; the trd and trh flags with the
        ' same number record extra neighbours for that attempt. They are fields, so values left
        ' from the previous drop must be cleared before any test reads them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own numbers. chiffre1g is paired with a neighbour's d value,
        ' chiffre1d with a g value and chiffre1h with a b value in the calculation rows built
        ' below.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 1

        ' Attempt 1 scans the odd-numbered names triangle1_1 to triangle61_5 and looks each one up
        ' by name in Panel1.Controls. Disabled controls count as placed pieces, and this handler
        ' disables triangle61_2 itself once it snaps.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Snapping is allowed only while the piece's top is above socle1.Top minus
                        ' the height of triangle1_1. A piece dropped lower finds no anchor in this
                        ' attempt and ends up back at triangle61_1's position unless a later
                        ' attempt anchors it.
                        If ctrl.Enabled = False And triangle61_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 keeps what follows the eight letters of
                            ' "triangle", so triangle12_3 gives the key coul12_3d. The last letter
                            ' chooses which side of the placed piece is checked.
                            Couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The couleur test below reads couleur right after this call.
                            couleur_triangle()
                            ' The piece snaps when it is within 10 pixels of the spot 30 pixels
                            ' right of the placed piece. For a placed piece at Left 100, Top 200,
                            ' a drop at Left 135, Top 195 gives differences 5 and -5, so the piece
                            ' is moved to Left 130, Top 200.
                            If (triangle61_2.Top - ctrl.Top <= 10) And (triangle61_2.Top - ctrl.Top >= -10) And (triangle61_2.Left - (ctrl.Left + 30) <= 10) And (triangle61_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 2 or 4 accepts a piece on this side. Any other
                                ' value rejects the drop at the first close match, even if another
                                ' placed piece would have fitted.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the key in chiffre, and its d result is
                                    ' kept in chiffre2d for the first row of the calculation form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle61_2.Top = ctrl.Top
                                    triangle61_2.Left = (ctrl.Left + 30)
                                    ' Disabling the piece marks it as placed for later scans. The
                                    ' loops keep running after a snap, so another placed piece in
                                    ' range can still move the piece again or reject it.
                                    triangle61_2.Enabled = False
                                    trg1 = 1

                                Else

                                    ' On rejection the piece goes back to triangle61_1's position.
                                    ' Exit Sub also skips the counter update at the end.
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once the piece is fixed, this looks for a placed piece exactly 30 pixels to its right at
        ' the same Top. This check needs exact pixel equality, not the 10-pixel window used for
        ' the snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g side of the right-hand neighbour is looked up here and
                                ' must have couleur 3 or 4.
                                Couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle61_2.Left + 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g fills the second calculation row, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A clashing right-hand neighbour undoes the snap. The
                                        ' piece returns to triangle61_1's position and is
                                        ' re-enabled so it can be dragged again.
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        triangle61_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' This checks for a placed piece exactly 53 pixels above at the same Left, using its b
        ' side. Every couleur from 1 to 4 is accepted, so only a value outside that range rejects
        ' the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                Couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle61_2.Top - 53) = ctrl3.Top And triangle61_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b fills the third calculation row, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        triangle61_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Even-numbered pieces (suffix 2, 4 or 6) that are placed at exactly this position make
        ' the drop fail. This runs before any form is created, so an overlap never opens a
        ' calculation window, and it runs even when no anchor was found.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself. Its suffix 2 is in the
                            ' scanned range and it is disabled after a snap, so without this test
                            ' it would always match its own position.
                            If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                triangle61_2.Enabled = True
                                triangle61_2.Top = triangle61_1.Top
                                triangle61_2.Left = triangle61_1.Left
                                triangle61_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The calculation window opens only for an attempt-1 anchor. Row 1 always holds the anchor
        ' pair, and rows 2 and 3 are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            Dim calc1 As New calculseul
            calc1.Show()
            ' operation chooses the sign. 1 adds, 2 subtracts and 4 divides with the larger value
            ' first, and 3 multiplies in random order. For operation 2 with chiffre2d 3 and
            ' chiffre1g 5, chiffre1 shows 5 and chiffre2 shows 3. Any other operation value leaves
            ' the row as the form created it.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then

                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with equal odds. Randomize reseeds from the system timer, and mul only
                ' decides which operand is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If

                calc1.signe1.Text = ":"

            End If
            ' Row 2 pairs the right-hand neighbour's g value with chiffre1d, using the same
            ' per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If

                    calc1.signe2.Text = ":"

                End If
            End If
            ' Row 3 pairs the upper neighbour's b value with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4b
                    calc1.chiffre6.Text = chiffre1h
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If

                    calc1.signe3.Text = ":"
                End If
            End If

            ' A missing side shows "/" in its operands and result, and the result box is disabled
            ' so only real rows can be answered.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, which leaves just the
            ' anchor row.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets nombrechiffre followed by " x".
            ' Row 1 always gets it, and rows 2 and 3 only when present.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Attempt 2 mirrors attempt 1 with the piece 30 pixels to the left of a placed piece,
        ' whose g side must have couleur 3 or 4. For a placed piece at Left 100, Top 200, a drop
        ' at Left 62, Top 208 gives differences -8 and 8, so the piece snaps to Left 70, Top 200.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_2.Top < (socle1.Top - triangle1_1.Height) Then
                                Couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle61_2.Top - ctrl.Top <= 10) And (triangle61_2.Top - ctrl.Top >= -10) And (triangle61_2.Left - (ctrl.Left - 30) <= 10) And (triangle61_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_2.Top = ctrl.Top
                                        triangle61_2.Left = (ctrl.Left - 30)
                                        triangle61_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here, and this handler never
                                        ' clears it.
                                        gauche = 1

                                    Else
                                        ' A wrong couleur sends the piece back and ends the
                                        ' handler without counting it.
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a placed piece exactly 30 pixels to the left. Its d side must have
            ' couleur 2 or 4, and its value becomes chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_2.Left - 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The right-hand anchor has already moved the piece,
                                            ' so a clash on the left undoes that move and
                                            ' re-enables the piece.
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The check for a placed piece 53 pixels above is the same as in attempt 1, and it
            ' again feeds chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle61_2.Top - 53) = ctrl3.Top And triangle61_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' This repeats the even-numbered overlap check so that a collision cancels attempt 2
            ' before its form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                    triangle61_2.Enabled = True
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    triangle61_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The calc2 rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g and chiffre4b
            ' with chiffre1h.
            If trg2 = 1 Then
                Dim calc2 As New calculseul
                calc2.Show()
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction, the larger of the anchor value and chiffre1d goes first.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If

                    calc2.signe1.Text = ":"
                End If

                ' Row 2 exists only if a left-hand neighbour was found with an accepted couleur.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the upper neighbour's b value against the piece's own chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If

                        calc2.signe3.Text = ":"

                    End If
                End If

                ' Unused rows are blanked with "/" and disabled, as in the first form.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' The multiple prefix is applied only to the rows that were filled.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Attempt 3 runs only when no side anchor was found and places the piece directly below a
        ' placed piece. For a placed piece at Left 100, Top 200, the target is Top 253; a drop at
        ' Left 96, Top 260 gives differences 7 and -4, so the piece snaps to Left 100, Top 253.
        ' Every couleur from 1 to 4 is accepted on the b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_2.Top < (socle1.Top - triangle1_1.Height) Then
                                Couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle61_2.Top - ctrl.Top - 53 <= 10) And (triangle61_2.Top - ctrl.Top - 53 >= -10) And (triangle61_2.Left - ctrl.Left <= 10) And (triangle61_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is the anchor's b value and is paired with
                                        ' chiffre1h in row 1.
                                        chiffre2b = chiffreb
                                        triangle61_2.Top = ctrl.Top + 53
                                        triangle61_2.Left = ctrl.Left
                                        triangle61_2.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a placed piece exactly 30 pixels to the left. Its d side must have
            ' couleur 2 or 4, and it sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_2.Left - 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Here trh3 marks a right-hand neighbour, not one above. Its g side must have couleur
            ' 3 or 4, and its value goes to chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    Couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle61_2.Left + 30) = ctrl3.Left And triangle61_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The same overlap check against placed even-numbered pieces is made before the third
            ' form can open.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                    triangle61_2.Enabled = True
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    triangle61_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The calc3 rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim calc3 As New calculseul
                calc3.Show()
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If

                    calc3.signe1.Text = ":"

                End If
                ' Row 2 comes from the left-hand neighbour, as in attempt 2.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"

                    End If
                End If

                ' Row 3 is built from the right-hand neighbour found in this attempt, so its
                ' operand is chiffre4g rather than chiffre4b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If

                        calc3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are blanked and disabled, and total is disabled when only the
                ' anchor row is left.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                ' The multiple prefix is added for the anchor row and any neighbour rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' If no attempt found an anchor, the piece returns to triangle61_1's position. Enabled is
        ' not changed here because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_2.Top = triangle61_1.Top
            triangle61_2.Left = triangle61_1.Left
        End If
        ' Each successful placement raises compteurtriangle by one and shows it in compteur. Every
        ' rejection path leaves through Exit Sub earlier, so it is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
