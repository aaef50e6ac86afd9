' Handles a mouse release on the control triangle40_6 inside Panel1 and decides whether it can
' stay where it was dropped. The first attempt snaps it 30 px to the right of an already placed
' (disabled) odd-numbered triangle. The second snaps it 30 px to the left of one, and the third
' snaps it 53 px below one; each later attempt runs only if the earlier ones did not snap. After a
' snap, the other two sides are checked at exact offsets, colour codes come from couleur_triangle
' and numbers from chiffrage, and an even-numbered piece already on the same spot causes a
' rejection. A rejected drop sends the piece back to triangle40_1's position. An accepted drop
' opens a calculseul form with up to three arithmetic rows built from the touching numbers and the
' shared operation value, then raises the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is carried by shared form fields rather than a return value. The trg flags record
    ''' which attempt snapped, the trd/trh flags record the extra neighbours that were found, and
    ''' the chiffre fields hold the numbers those rows display. Each Exit Sub below ends the handler
    ''' before the calculseul form or the counter is reached.
    ''' </summary>
    Private Sub triangle40_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_6.MouseUpEvent
        ' Button value 2 swaps this control for triangle40_1. The placement logic below does not
        ' run.
        If e.button = 2 Then
            triangle40_6.Visible = False
            triangle40_1.Visible = True
            triangle40_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any button other than 2, including button 1, still runs
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release. Without this, a previous drop's flags could
        ' open extra calculseul rows or block a later attempt, because each attempt is gated on
        ' trg1/trg2 being 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this control's own three numbers: 8 for the g value, 8 for the d value and 7
        ' for the h value. Every calculseul row pairs one of them with a number read from a
        ' touching neighbour.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1h = 7


        ' Scans the names triangle1_1 to triangle61_5, odd suffixes 1, 3 and 5 only, which gives
        ' 183 names. For each name it walks every control in Panel1. triangle40_6 has suffix 6 and
        ' so is never one of the candidates here.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, because a snap disables
                        ' the piece at the end of this block. The height rule requires the dragged
                        ' piece's Top to be above socle1.Top by more than triangle1_1.Height, so
                        ' drops too close to the base never snap.
                        If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle". For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d". couleur is read after couleur_triangle runs, so the
                            ' call must come before the colour test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()

                            ' The tolerance is ±10 px around the spot 30 px right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 with a drop at
                            ' Left 137, Top 195 gives 137-130=7 and 195-200=-5, so both checks
                            ' pass and the piece snaps to (130, 200).
                            If triangle40_6.Top - ctrl.Top <= 10 And triangle40_6.Top - ctrl.Top >= -10 And triangle40_6.Left - (ctrl.Left + 30) <= 10 And triangle40_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 accept this side. Any other value
                                ' rejects the whole drop, even if another candidate could have
                                ' matched later in the scan.
                                If couleur = 1 Or couleur = 4 Then


                                    ' chiffrage is called with chiffre set to the same key as
                                    ' couleur1. Its result in chiffred is copied to chiffre2d
                                    ' straight away, because later chiffrage calls in this handler
                                    ' can change that shared field.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap sets exact coordinates. The neighbour and occupancy
                                    ' checks below compare with plain equality, so they depend on
                                    ' this exact placement and not on the rough drop point.
                                    triangle40_6.Top = ctrl.Top
                                    triangle40_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, both for the scans run
                                    ' by other pieces and for the exact-position checks here. The
                                    ' scan does not stop after a match, so later candidates are
                                    ' still tested against the new position.
                                    triangle40_6.Enabled = False
                                    trg1 = 1
                                Else

                                    ' A colour mismatch sends the piece back to triangle40_1's
                                    ' coordinates and leaves without opening a form or counting a
                                    ' placement.
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' This runs only after the right-of snap. It looks for a placed odd piece sitting exactly
        ' 30 px to the right on the same row, and reads that piece's colour with the "g" key.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' There is no tolerance here. With the piece snapped at Left 130,
                                ' Top 200, only a disabled candidate at exactly Left 160, Top 200
                                ' qualifies.
                                If triangle40_6.Left + 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                    ' This side accepts colour codes 2 and 4. A mismatch undoes
                                    ' the snap that was already made.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's g-keyed number goes to chiffre3g and is
                                        ' later paired with this piece's chiffre1d in row 2.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        ' The piece is re-enabled because the snap disabled it.
                                        ' Without that, the rejected piece would still count as
                                        ' placed in every later scan.
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        triangle40_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This third check also runs only after the right-of snap. It looks for a placed odd piece
        ' exactly 53 px above with the same Left, and reads its "b" key.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: with the piece at Top 200, Left 130, a candidate at Top
                                ' 147, Left 130 matches, since 200-53=147.
                                If triangle40_6.Top - 53 = ctrl3.Top And triangle40_6.Left = ctrl3.Left Then
                                    ' This side accepts colour codes 3 and 4. Any other colour
                                    ' rejects the drop and restores the piece.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b holds the number of the piece above. Row 3
                                        ' pairs it with chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else

                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        triangle40_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' The occupancy check scans even suffixes 2, 4 and 6. It rejects the drop if any disabled
        ' one sits at exactly the same Top and Left. The name test excludes triangle40_6 itself,
        ' which is disabled after a snap and has suffix 6. This check runs whether or not the snap
        ' happened.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle40_6") Then
                                ' The reset restores the enabled state that the snap removed and
                                ' puts the piece back on triangle40_1's spot before leaving.
                                triangle40_6.Enabled = True
                                triangle40_6.Top = triangle40_1.Top
                                triangle40_6.Left = triangle40_1.Left
                                triangle40_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A new calculseul form is created only when the right-of snap was accepted and all three
        ' checks passed. Timer2 is started and valide set to "1" at that moment.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any
            ' other value leaves row 1's fields and sign as the new form has them. Row 1 pairs the
            ' left neighbour's chiffre2d with this piece's chiffre1g.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger value goes first. Example: chiffre2d 5 and
                    ' chiffre1g 8 give "8 - 5". Equal values take the Else branch, which puts
                    ' chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int gives
                        ' 1 or 2. For example, Rnd 0.7 gives 2.4, so mul is 2 and chiffre1g is
                        ' shown first.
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
                    Else
                        If operation = 4 Then
                            ' Division orders its operands the same way as subtraction, larger
                            ' first by the > comparison.
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If
                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If


            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this piece's chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre3g 3 against chiffre1d 8 takes the Else branch and shows
                        ' "8 - 3".
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If


            ' Row 3 is filled only when the piece above was found. It pairs chiffre4b with this
            ' piece's chiffre1h, which is 7.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                Else
                    If operation = 2 Then
                        ' Example: chiffre4b 9 against chiffre1h 7 keeps chiffre4b first and shows
                        ' "9 - 7".
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If


            ' When a row has no neighbour, its operand boxes and result box all show "/" and the
            ' result box is disabled, so only the rows that exist can be answered.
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
            ' total is disabled only when both extra rows are missing. If even one of them exists,
            ' total stays active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of row 1 and of each row that was
            ' filled get nombrechiffre followed by " x". Rows marked "/" keep their labels.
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


        ' The left-of attempt runs only when the right-of attempt did not snap. It looks for a
        ' placed odd piece whose right neighbour slot is near the drop point.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate is read with the "g" key and accepts colour codes
                                ' 2 and 4, mirroring the "d" key and codes 1 and 4 of the first
                                ' attempt.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The window is ±10 px around the spot 30 px left of the
                                ' candidate. Example: a candidate at Left 100, Top 200 with a drop
                                ' at Left 64, Top 208 gives 64-70=-6 and 8, so the piece snaps to
                                ' (70, 200).
                                If triangle40_6.Top - ctrl.Top <= 10 And triangle40_6.Top - ctrl.Top >= -10 And triangle40_6.Left - (ctrl.Left - 30) <= 10 And triangle40_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The candidate's g-keyed number is stored in chiffre2g,
                                        ' which row 1 pairs with this piece's chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle40_6.Top = ctrl.Top
                                        triangle40_6.Left = ctrl.Left - 30
                                        triangle40_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this snap. Nothing else in
                                        ' this handler sets or clears it.
                                        gauche = 1
                                    Else

                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        ' A rejection in this first scan leaves before the piece
                                        ' has been disabled by this attempt, so only its position
                                        ' is restored.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the left-of snap, this looks for a placed odd piece exactly 30 px further left
            ' on the same row, read with the "d" key.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' Example: with the piece at Left 70, only a candidate at
                                    ' exactly Left 40 and the same Top qualifies.
                                    If triangle40_6.Left - 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' The left neighbour's number goes to chiffre3d. Row 2
                                            ' pairs it with chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            ' The piece is re-enabled because the left-of snap
                                            ' disabled it, then the handler leaves without a form
                                            ' or a count.
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same above check as in the first attempt: a piece exactly 53 px higher
            ' with the same Left, "b" key, and colour codes 3 or 4. Its number goes into the same
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle40_6.Top - 53 = ctrl3.Top And triangle40_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else

                                            ' The rejection restores the position and the enabled
                                            ' state that the snap removed.
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The occupancy check is repeated for this attempt. It runs even when the left-of snap
            ' failed, comparing against the piece's unsnapped drop position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle40_6") Then
                                    triangle40_6.Enabled = True
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    triangle40_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form is built exactly as in the first attempt, but from the left-of snap's
            ' values.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                ' Row 1 pairs the right-hand candidate's chiffre2g with this piece's chiffre1d,
                ' applying the same ordering rules for "-" and ":" and the same random order for
                ' "x".
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d
                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If


                ' Row 2 exists only if the left neighbour was found, and pairs chiffre3d with
                ' chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If


                ' Row 3 exists only if a piece sits above, and pairs chiffre4b with chiffre1h.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul.chiffre5.Text = chiffre4b
                                        calcul.chiffre6.Text = chiffre1h
                                    Else
                                        calcul.chiffre5.Text = chiffre1h
                                        calcul.chiffre6.Text = chiffre4b
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If


                ' Missing rows are handled the same way as before: "/" in every box and the result
                ' box disabled, checked with this attempt's trd2 and trh2.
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
                ' total is disabled only when the left-of snap found no second or third neighbour.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If


                ' The " x" operand labels follow the same rule as before, based on which rows this
                ' attempt filled.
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


        ' The below attempt runs only if neither side attempt snapped. It looks for a placed odd
        ' piece whose slot 53 px lower is near the drop point.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate above is read with the "b" key and accepts colour
                                ' codes 3 and 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: a candidate at Top 100, Left 200 with a drop at Top
                                ' 160, Left 195 gives 160-100-53=7 and -5, so the piece snaps to
                                ' Top 153, Left 200.
                                If (triangle40_6.Top - ctrl.Top - 53 <= 10 And triangle40_6.Top - ctrl.Top - 53 >= -10 And triangle40_6.Left - ctrl.Left <= 10 And triangle40_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' The upper piece's b-keyed number goes to chiffre2b,
                                        ' which row 1 pairs with this piece's chiffre1h.
                                        chiffre2b = chiffreb

                                        triangle40_6.Top = ctrl.Top + 53
                                        triangle40_6.Left = ctrl.Left
                                        triangle40_6.Enabled = False
                                        ' A successful snap here disables the piece, marking it as
                                        ' placed for the side and occupancy checks that follow.
                                        trg3 = 1
                                    Else

                                        ' A colour mismatch restores only the position, since this
                                        ' attempt has not yet disabled the piece.
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the below snap, this looks for a placed odd piece exactly 30 px to the left on
            ' the same row, read with the "d" key and colour codes 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle40_6.Left - 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' That left neighbour's number goes to chiffre3d, the
                                            ' same field the left-of attempt uses, and row 2 pairs
                                            ' it with chiffre1g.
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            ' The rejection undoes the below snap, both position
                                            ' and enabled state.
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the right-side check for the below snap: a piece exactly 30 px right on the
            ' same row, "g" key, colour codes 2 or 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' Example: with the piece at Left 200, only a candidate at
                                    ' exactly Left 230 and the same Top qualifies.
                                    If triangle40_6.Left + 30 = ctrl3.Left And triangle40_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' The right neighbour's number goes to chiffre4g. Row
                                            ' 3 pairs it with chiffre1d.
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else

                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The occupancy check is repeated once more. It compares against the snapped position
            ' when trg3 is 1, and against the drop point otherwise.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle40_6") Then
                                    triangle40_6.Enabled = True
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    triangle40_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The form is built from the below snap's values, with row 3 holding a side neighbour
            ' here rather than a piece above.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                ' Row 1 pairs chiffre2b with chiffre1h. Example with operation 2: chiffre2b 4
                ' against 7 shows "7 - 4".
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2b
                                calcul.chiffre2.Text = chiffre1h
                            Else
                                calcul.chiffre1.Text = chiffre1h
                                calcul.chiffre2.Text = chiffre2b
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul.chiffre1.Text = chiffre2b
                                    calcul.chiffre2.Text = chiffre1h
                                Else
                                    calcul.chiffre1.Text = chiffre1h
                                    calcul.chiffre2.Text = chiffre2b
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If


                ' Row 2 pairs chiffre3d with chiffre1g, filled only if the left neighbour was
                ' found.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If


                ' Row 3 pairs chiffre4g with chiffre1d, filled only if the right neighbour was
                ' found.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4g
                                    calcul.chiffre6.Text = chiffre1d
                                Else
                                    calcul.chiffre5.Text = chiffre1d
                                    calcul.chiffre6.Text = chiffre4g
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul.chiffre5.Text = chiffre4g
                                        calcul.chiffre6.Text = chiffre1d
                                    Else
                                        calcul.chiffre5.Text = chiffre1d
                                        calcul.chiffre6.Text = chiffre4g
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If


                ' Missing rows for this attempt get "/" and disabled result boxes, based on trd3
                ' and trh3.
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
                ' total is disabled only when the below snap found neither side neighbour.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If


                ' The " x" operand labels follow the same rule as before, based on which rows this
                ' attempt filled.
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


        ' If no attempt snapped, the piece returns to triangle40_1's spot. It was not disabled by
        ' this handler in that case, so its enabled state is left as is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_6.Top = triangle40_1.Top
            triangle40_6.Left = triangle40_1.Left
        End If

        ' Every rejection path leaves with Exit Sub before this point, so compteurtriangle grows
        ' by one only for an accepted placement, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
