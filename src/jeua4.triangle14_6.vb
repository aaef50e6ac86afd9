' Handles the release of the draggable piece triangle14_6 on Panel1. It tries to snap the piece 30
' pixels to the right of, 30 pixels to the left of, or 53 pixels below an already placed
' odd-suffixed piece, in that order, trying a later position only when no earlier one snapped. For
' the snapped spot it checks each touching side through couleur_triangle and reads that side's
' number through chiffrage. Any mismatch, or an overlap with a placed even-suffixed piece, sends
' the piece back to triangle14_1's position. A successful drop opens a new calculseul form with
' one operand pair per touching side, signed according to operation, and raises compteurtriangle
' by one.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs when a drag of this piece ends. It reads and overwrites class-level state: the tr
    ''' flags, the chiffre fields, couleur, mul, operation, chiffremultiple, nombrechiffre and
    ''' compteurtriangle. couleur_triangle and chiffrage get their input and return their output
    ''' through fields (couleur1/couleur and chiffre/chiffred, chiffreg, chiffreb), not through
    ''' parameters, so each call must be set up just before it and read just after it. e.button
    ''' follows the ActiveX convention: 1 is the left button and 2 the right button.
    ''' </summary>
    Private Sub triangle14_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_6.MouseUpEvent
        ' The right button swaps this piece for triangle14_1. Every rejected drop sends the piece
        ' back to triangle14_1's position. The rest of the handler does not run after the swap.
        If e.button = 2 Then
            ' The swap only toggles visibility and z-order. Nothing is moved, so triangle14_1
            ' shows wherever it already sits, and triangle14_6 keeps its last position while
            ' hidden.
            triangle14_6.Visible = False
            triangle14_1.Visible = True
            triangle14_1.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared before any placement test, so every early Exit Sub below still
        ' leaves the drag marked as finished.
        If e.button = 1 Then

            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they keep their values between calls.
        ' Zeroing them here stops a previous drop from steering the branches below. trg1, trg2 and
        ' trg3 record which placement snapped. The trd and trh flags record whether the second and
        ' third neighbour checks matched, and each of them turns on a row in the result form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's three sides. In every placement the pairing is
        ' the same: chiffre1g goes with a neighbour's d side, chiffre1d with a g side, and
        ' chiffre1h with a b side.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 6

        ' Builds the names triangle1_1 through triangle61_5 using odd suffixes only (1, 3 and 5),
        ' which is 183 names. Each name is compared against every control in Panel1. A match
        ' counts only if it is disabled, because a piece is disabled once it has been placed, as
        ' this piece is when it snaps.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The second condition rejects drops near socle1: the piece's Top must be
                        ' more than one triangle1_1 height above socle1.Top. For example, with
                        ' socle1.Top at 400 and a height of 50, only Top values under 350 are
                        ' tested here. Lower drops fall through to the send-back at the end of the
                        ' handler.
                        If ctrl.Enabled = False And triangle14_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle5_3 yields "coul5_3d". Because couleur is tested right after
                            ' this call, couleur_triangle is relied on to set it from couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is 10 pixels either way around ctrl.Top and around
                            ' ctrl.Left + 30. Example: ctrl at Left 100, Top 200 and a drop at
                            ' Left 137, Top 194 give differences of 7 and -6, both inside, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle14_6.Top - ctrl.Top <= 10 And triangle14_6.Top - ctrl.Top >= -10 And _
                        triangle14_6.Left - (ctrl.Left + 30) <= 10 And triangle14_6.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only a couleur of 1 or 4 on the neighbour's d side is accepted.
                                ' chiffrage turns the same name into chiffred, which is kept as
                                ' chiffre2d for the first operand row.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and overlap tests below use exact equality, which would fail
                                    ' at the raw drop point. Disabling the piece marks it as
                                    ' placed for the scans of later drops.
                                    triangle14_6.Top = ctrl.Top
                                    triangle14_6.Left = ctrl.Left + 30
                                    triangle14_6.Enabled = False
                                    ' trg1 = 1 unlocks the two neighbour checks, the form and the
                                    ' counter for this drop. It also skips the other two
                                    ' placements, which run only while it is 0.
                                    trg1 = 1
                                Else

                                    ' Exiting here ends the handler at once, so the left-side and
                                    ' below placements are never tried for this drop, even if they
                                    ' would have matched.
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, this scan looks for a placed odd-suffixed piece exactly 30
        ' pixels to its right on the same Top. That piece's g side must have couleur 2 or 4. If no
        ' piece is there, nothing fails; trd1 just stays 0 and the second row is blanked.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle14_6.Left + 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's number becomes chiffre3g, the left
                                        ' operand candidate of the second row, and trd1 = 1 turns
                                        ' that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' The piece was already disabled when it snapped, so it is
                                        ' enabled again here. A returned piece left disabled would
                                        ' match the placed-piece scans of later drops.
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        triangle14_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed odd-suffixed piece exactly 53 pixels above at the same Left. Its b
        ' side must have couleur 3 or 4. Its number becomes chiffre4b, and trh1 = 1 turns on the
        ' third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle14_6.Top - 53 = ctrl3.Top And triangle14_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else

                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        ' As with the right neighbour, the piece is re-enabled
                                        ' because it had been disabled when it snapped.
                                        triangle14_6.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap test: a placed even-suffixed piece (suffix 2, 4 or 6) at exactly this Top and
        ' Left blocks the drop. The name check keeps the piece from matching itself, since
        ' triangle14_6 is among the scanned names and is now disabled at that very spot. This test
        ' runs whether or not this placement snapped.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                triangle14_6.Enabled = True
                                triangle14_6.Top = triangle14_1.Top
                                triangle14_6.Left = triangle14_1.Left
                                triangle14_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only when every check above passed. Each accepted drop creates and shows a new
        ' calculseul form, and no reference to it is kept once the handler returns.
        If trg1 = 1 Then

            Dim resultat As New calculseul
            resultat.Show()

            ' operation sets the sign for all three rows: 1 gives "+", 2 gives "-", 3 gives "x"
            ' and 4 gives ":". Any other value writes neither sign nor operands for a row.
            If operation = 1 Then

                ' For addition the neighbour's number always comes first and this piece's fixed
                ' number second.
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            Else
                If operation = 2 Then


                    ' For subtraction the larger number goes first, so the difference shown is
                    ' never negative. For example, chiffre2d 4 against chiffre1g 6 fails the test
                    ' and shows "6 - 4". Equal values take the Else branch, which shows the same
                    ' pair either way.
                    If chiffre2d > chiffre1g Then
                        resultat.chiffre1.Text = chiffre2d
                        resultat.chiffre2.Text = chiffre1g
                    Else
                        resultat.chiffre1.Text = chiffre1g
                        resultat.chiffre2.Text = chiffre2d

                    End If
                    resultat.signe1.Text = "-"
                Else
                    If operation = 3 Then

                        ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1),
                        ' so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1 or 2 with equal odds.
                        ' That result decides which number is written first for the
                        ' multiplication.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            resultat.chiffre1.Text = chiffre2d
                            resultat.chiffre2.Text = chiffre1g
                        Else
                            resultat.chiffre1.Text = chiffre1g
                            resultat.chiffre2.Text = chiffre2d
                        End If
                        resultat.signe1.Text = "x"
                    Else
                        If operation = 4 Then

                            ' Division uses the same larger-first rule as subtraction. For
                            ' example, chiffre1g 6 and chiffre2d 3 show "6 : 3".
                            If chiffre2d > chiffre1g Then
                                resultat.chiffre1.Text = chiffre2d
                                resultat.chiffre2.Text = chiffre1g
                            Else
                                resultat.chiffre1.Text = chiffre1g
                                resultat.chiffre2.Text = chiffre2d
                            End If
                            resultat.signe1.Text = ":"
                        End If
                    End If
                End If
            End If


            ' The second row pairs the right neighbour's chiffre3g with this piece's chiffre1d,
            ' using the same per-operation ordering as the first row.
            If trd1 = 1 Then ' resultat 2
                If operation = 1 Then

                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"

                Else
                    If operation = 2 Then

                        If chiffre3g > chiffre1d Then

                            resultat.chiffre3.Text = chiffre3g
                            resultat.chiffre4.Text = chiffre1d
                        Else
                            resultat.chiffre3.Text = chiffre1d
                            resultat.chiffre4.Text = chiffre3g

                        End If
                        ' Here the larger of chiffre3g and chiffre1d is already placed first, so
                        ' the form shows a non-negative difference.
                        resultat.signe2.Text = "-"
                    Else

                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                resultat.chiffre3.Text = chiffre3g
                                resultat.chiffre4.Text = chiffre1d
                            Else
                                resultat.chiffre3.Text = chiffre1d
                                resultat.chiffre4.Text = chiffre3g
                            End If
                            ' mul is a shared field, so this draw replaces the value used for the
                            ' first row. Each row gets its own independent order.
                            resultat.signe2.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre3g > chiffre1d Then

                                    resultat.chiffre3.Text = chiffre3g
                                    resultat.chiffre4.Text = chiffre1d
                                Else
                                    resultat.chiffre3.Text = chiffre1d
                                    resultat.chiffre4.Text = chiffre3g

                                End If
                                resultat.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' The third row pairs the upper neighbour's chiffre4b with this piece's chiffre1h.
            If trh1 = 1 Then ' resultat 3
                If operation = 1 Then

                    resultat.chiffre5.Text = chiffre4b
                    resultat.chiffre6.Text = chiffre1h
                    resultat.signe3.Text = "+"
                Else
                    If operation = 2 Then


                        If chiffre4b > chiffre1h Then
                            resultat.chiffre5.Text = chiffre4b
                            resultat.chiffre6.Text = chiffre1h
                        Else
                            resultat.chiffre5.Text = chiffre1h
                            resultat.chiffre6.Text = chiffre4b

                        End If
                        resultat.signe3.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                resultat.chiffre5.Text = chiffre4b
                                resultat.chiffre6.Text = chiffre1h
                            Else
                                resultat.chiffre5.Text = chiffre1h
                                resultat.chiffre6.Text = chiffre4b
                            End If

                            resultat.signe3.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre4b > chiffre1h Then
                                    resultat.chiffre5.Text = chiffre4b
                                    resultat.chiffre6.Text = chiffre1h
                                Else
                                    resultat.chiffre5.Text = chiffre1h
                                    resultat.chiffre6.Text = chiffre4b
                                End If
                                resultat.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A row with no matching neighbour gets "/" in both operands and in its answer field,
            ' and that field is disabled, so the form only asks for rows that exist.
            If trd1 = 0 Then


                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If
            ' When only the first row is filled, total is blanked and disabled as well. If either
            ' of the other rows is filled, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False

            End If

            ' When chiffremultiple is 1, m1 and m2 get nombrechiffre followed by " x". m3/m4 and
            ' m5/m6 are set only for rows that were filled, so the blanked rows keep whatever the
            ' form starts with.
            If chiffremultiple = 1 Then

                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"

                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"

                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '******************************************* gauche ********************************
        If trg1 = 0 Then

            ' Second placement, tried only when the first did not snap. The piece goes 30 pixels
            ' to the left of a placed odd-suffixed piece, so that piece's g side is tested
            ' (couleur 2 or 4) and its number goes to chiffre2g.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window example: ctrl at Left 100, Top 200 targets Left 70. A
                                ' drop at Left 62, Top 209 gives differences of -8 and 9, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle14_6.Top - ctrl.Top <= 10 And triangle14_6.Top - ctrl.Top >= -10 And _
                                triangle14_6.Left - (ctrl.Left - 30) <= 10 And triangle14_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_6.Top = ctrl.Top
                                        triangle14_6.Left = ctrl.Left - 30
                                        triangle14_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not reset at
                                        ' the top of this handler, so it keeps the value 1 across
                                        ' later drops.
                                        gauche = 1
                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Further neighbours for this placement: a placed piece exactly 30 pixels to the left
            ' (its d side, couleur 1 or 4, into chiffre3d) and one 53 pixels above (its b side,
            ' couleur 3 or 4, into chiffre4b).
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_6.Left - 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            ' A mismatch on the far-left neighbour undoes the
                                            ' snap. The piece moves back and is re-enabled so
                                            ' later scans do not see it as placed.
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle14_6.Top - 53 = ctrl3.Top And triangle14_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else

                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rule as in the first placement, and it runs even when this placement
            ' did not snap. A drop exactly on a placed even piece still returns the piece here.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                    triangle14_6.Enabled = True
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    triangle14_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is filled as in the first placement, with the sides swapped: chiffre2g
            ' pairs with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim resultat As New calculseul
                resultat.Show()

                If operation = 1 Then

                    resultat.chiffre1.Text = chiffre2g
                    resultat.chiffre2.Text = chiffre1d
                    resultat.signe1.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre2g > chiffre1d Then
                            resultat.chiffre1.Text = chiffre2g
                            resultat.chiffre2.Text = chiffre1d
                        Else
                            resultat.chiffre1.Text = chiffre1d
                            resultat.chiffre2.Text = chiffre2g

                        End If
                        resultat.signe1.Text = "-"
                    Else
                        ' A fresh random draw chooses the operand order for the multiplication, as
                        ' in the first placement.
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                resultat.chiffre1.Text = chiffre2g
                                resultat.chiffre2.Text = chiffre1d
                            Else
                                resultat.chiffre1.Text = chiffre1d
                                resultat.chiffre2.Text = chiffre2g
                            End If

                            resultat.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2g > chiffre1d Then
                                    resultat.chiffre1.Text = chiffre2g
                                    resultat.chiffre2.Text = chiffre1d
                                Else
                                    resultat.chiffre1.Text = chiffre1d
                                    resultat.chiffre2.Text = chiffre2g

                                End If
                                resultat.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If


                ' The second row is shown only if the far-left neighbour matched. Its pair is
                ' chiffre3d against this piece's chiffre1g.
                If trd2 = 1 Then ' resultat 2
                    If operation = 1 Then

                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g

                        resultat.signe2.Text = "+"

                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                resultat.chiffre3.Text = chiffre3d
                                resultat.chiffre4.Text = chiffre1g
                            Else
                                resultat.chiffre3.Text = chiffre1g
                                resultat.chiffre4.Text = chiffre3d

                            End If

                            resultat.signe2.Text = "-"
                        Else
                            If operation = 3 Then

                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    resultat.chiffre3.Text = chiffre3d
                                    resultat.chiffre4.Text = chiffre1g
                                Else
                                    resultat.chiffre3.Text = chiffre1g
                                    resultat.chiffre4.Text = chiffre3d
                                End If
                                resultat.signe2.Text = "x"
                            Else
                                If operation = 4 Then

                                    If chiffre3d > chiffre1g Then
                                        resultat.chiffre3.Text = chiffre3d
                                        resultat.chiffre4.Text = chiffre1g
                                    Else
                                        resultat.chiffre3.Text = chiffre1g
                                        resultat.chiffre4.Text = chiffre3d

                                    End If

                                    resultat.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third row uses the upper neighbour's chiffre4b against chiffre1h, the same
                ' pair as in the first placement.
                If trh2 = 1 Then ' resultat 3
                    If operation = 1 Then

                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                        resultat.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4b > chiffre1h Then
                                resultat.chiffre5.Text = chiffre4b
                                resultat.chiffre6.Text = chiffre1h
                            Else
                                resultat.chiffre5.Text = chiffre1h
                                resultat.chiffre6.Text = chiffre4b

                            End If

                            resultat.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    resultat.chiffre5.Text = chiffre4b
                                    resultat.chiffre6.Text = chiffre1h
                                Else
                                    resultat.chiffre5.Text = chiffre1h
                                    resultat.chiffre6.Text = chiffre4b
                                End If

                                resultat.signe3.Text = "x"
                            Else
                                If operation = 4 Then

                                    If chiffre4b > chiffre1h Then
                                        resultat.chiffre5.Text = chiffre4b
                                        resultat.chiffre6.Text = chiffre1h
                                    Else
                                        resultat.chiffre5.Text = chiffre1h
                                        resultat.chiffre6.Text = chiffre4b

                                    End If
                                    resultat.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Blanking is the same as in the first placement, but keyed on trd2 and trh2.
                If trd2 = 0 Then


                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False

                End If

                ' The m fields follow the same rule, keyed on this placement's flags.
                If chiffremultiple = 1 Then

                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"

                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        '*******************************************  bas *******************************************
        If trg1 = 0 And trg2 = 0 Then

            ' Third placement, only when neither side-by-side placement snapped. The piece goes 53
            ' pixels below a placed odd-suffixed piece, whose b side must have couleur 3 or 4. Its
            ' number goes to chiffre2b.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window example: ctrl at Left 100, Top 200 targets Top 253. A
                                ' drop at Left 95, Top 260 gives differences of 7 and -5, so the
                                ' piece snaps to Left 100, Top 253.
                                If triangle14_6.Top - ctrl.Top - 53 <= 10 And triangle14_6.Top - ctrl.Top - 53 >= -10 And _
                                triangle14_6.Left - ctrl.Left <= 10 And triangle14_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle14_6.Top = ctrl.Top + 53
                                        triangle14_6.Left = ctrl.Left

                                        triangle14_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle14_6.Top = triangle14_1.Top
                                        triangle14_6.Left = triangle14_1.Left

                                        ' A bad b side sends the piece back and ends the handler.
                                        ' Because this is the last placement, no other option
                                        ' remained anyway.
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours for this placement: a placed piece 30 pixels to the left (d side,
            ' couleur 1 or 4, into chiffre3d) and one 30 pixels to the right (g side, couleur 2 or
            ' 4, into chiffre4g). No vertical neighbour is checked here.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_6.Left - 30 = ctrl2.Left And triangle14_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_6.Left + 30 = ctrl3.Left And triangle14_6.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            triangle14_6.Top = triangle14_1.Top
                                            triangle14_6.Left = triangle14_1.Left
                                            triangle14_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rule against placed even-suffixed pieces, again excluding the piece
            ' itself.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_6.Top = ctrl4.Top And triangle14_6.Left = ctrl4.Left And ctrl4.Name <> "triangle14_6" Then
                                    triangle14_6.Enabled = True
                                    triangle14_6.Top = triangle14_1.Top
                                    triangle14_6.Left = triangle14_1.Left
                                    triangle14_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for this placement: chiffre2b pairs with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d. The ordering rules per operation are unchanged.
            If trg3 = 1 Then
                Dim resultat As New calculseul
                resultat.Show()

                If operation = 1 Then

                    resultat.chiffre1.Text = chiffre2b
                    resultat.chiffre2.Text = chiffre1h
                    resultat.signe1.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre2b > chiffre1h Then
                            resultat.chiffre1.Text = chiffre2b
                            resultat.chiffre2.Text = chiffre1h
                        Else
                            resultat.chiffre1.Text = chiffre1h
                            resultat.chiffre2.Text = chiffre2b

                        End If
                        resultat.signe1.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int(2 * Rnd() + 1)

                            If mul = 1 Then

                                resultat.chiffre1.Text = chiffre2b
                                resultat.chiffre2.Text = chiffre1h
                            Else
                                resultat.chiffre1.Text = chiffre1h
                                resultat.chiffre2.Text = chiffre2b
                            End If
                            resultat.signe1.Text = "x"
                        Else
                            If operation = 4 Then

                                If chiffre2b > chiffre1h Then
                                    resultat.chiffre1.Text = chiffre2b
                                    resultat.chiffre2.Text = chiffre1h
                                Else
                                    resultat.chiffre1.Text = chiffre1h
                                    resultat.chiffre2.Text = chiffre2b
                                End If
                                resultat.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row here comes from the left neighbour's d side, so it pairs with
                ' this piece's g number.
                If trd3 = 1 Then ' resultat 2
                    If operation = 1 Then

                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                resultat.chiffre3.Text = chiffre3d
                                resultat.chiffre4.Text = chiffre1g
                            Else
                                resultat.chiffre3.Text = chiffre1g
                                resultat.chiffre4.Text = chiffre3d
                            End If
                            resultat.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    resultat.chiffre3.Text = chiffre3d
                                    resultat.chiffre4.Text = chiffre1g
                                Else
                                    resultat.chiffre3.Text = chiffre1g
                                    resultat.chiffre4.Text = chiffre3d
                                End If

                                resultat.signe2.Text = "x"
                            Else
                                If operation = 4 Then

                                    If chiffre3d > chiffre1g Then
                                        resultat.chiffre3.Text = chiffre3d
                                        resultat.chiffre4.Text = chiffre1g
                                    Else
                                        resultat.chiffre3.Text = chiffre1g
                                        resultat.chiffre4.Text = chiffre3d
                                    End If
                                    resultat.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third row comes from the right neighbour's g side, paired with chiffre1d.
                If trh3 = 1 Then ' resultat 3
                    If operation = 1 Then

                        resultat.chiffre5.Text = chiffre4g
                        resultat.chiffre6.Text = chiffre1d
                        resultat.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4g > chiffre1d Then
                                resultat.chiffre5.Text = chiffre4g
                                resultat.chiffre6.Text = chiffre1d
                            Else
                                resultat.chiffre5.Text = chiffre1d
                                resultat.chiffre6.Text = chiffre4g
                            End If
                            resultat.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)

                                If mul = 1 Then

                                    resultat.chiffre5.Text = chiffre4g
                                    resultat.chiffre6.Text = chiffre1d
                                Else
                                    resultat.chiffre5.Text = chiffre1d
                                    resultat.chiffre6.Text = chiffre4g
                                End If

                                resultat.signe3.Text = "x"
                            Else
                                If operation = 4 Then

                                    If chiffre4g > chiffre1d Then
                                        resultat.chiffre5.Text = chiffre4g
                                        resultat.chiffre6.Text = chiffre1d
                                    Else
                                        resultat.chiffre5.Text = chiffre1d
                                        resultat.chiffre6.Text = chiffre4g
                                    End If
                                    resultat.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Blanking is keyed on trd3 and trh3, with the same effect on the answer fields
                ' and total.
                If trd3 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False

                End If

                ' The m fields are set under the same chiffremultiple rule.
                If chiffremultiple = 1 Then

                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"

                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"

                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement snapped, so the piece returns to triangle14_1's spot. This covers drops too
        ' close to socle1 and drops with no placed piece inside any window.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle14_6.Top = triangle14_1.Top
            triangle14_6.Left = triangle14_1.Left
        End If

        ' The placements exclude each other, and every rejection exits before this point. So at
        ' most one of trg1, trg2 and trg3 is 1 here, and each accepted drop raises
        ' compteurtriangle by exactly one before it is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
