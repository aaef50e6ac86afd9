' Handles the mouse release on the triangle23_6 picture of the jeua4 form. A right click swaps the
' picture for triangle23_1, and a left release tries to snap the piece against a triangle already
' placed in Panel1. Placement is tried in a fixed order: to the right of a placed piece, then to
' its left, then below it. The first snap sets trg1, trg2 or trg3, and the other two sides are
' then checked against neighbours at exact coordinates. Each touching side is accepted through
' couleur_triangle, read back in couleur, and its number comes from chiffrage through chiffred,
' chiffreg or chiffreb. A successful placement opens a calculseul form with one operation per
' contact and increments compteurtriangle, while a colour mismatch or an occupied spot sends the
' piece back to triangle23_1's position and leaves the handler early.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle23_6. The flags, numbers, loop names and couleur
    ''' used below are not declared in this method, and each call overwrites what the previous call
    ''' left in them.
    ''' </summary>
    Private Sub triangle23_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_6.MouseUpEvent
        ' The swap is done by visibility alone: no position is copied, so triangle23_1 appears
        ' wherever it already sits, and BringToFront keeps it drawn above overlapping pictures in
        ' the panel.
        If e.button = 2 Then 'rotation du triangle avec bouton droit de la souris
            triangle23_6.Visible = 0
            triangle23_1.Visible = 1
            triangle23_1.BringToFront()
            Exit Sub
        End If


        ' This is a single-line If, so only _mouseDown depends on the button. The flag resets and
        ' the placement checks below do not run after a right click, which has already left the
        ' handler.
        If e.button = 1 Then _mouseDown = False
        ' The flags must start at 0 on each release because every later block picks its path from
        ' them. The suffixes 1, 2 and 3 belong to the right-of, left-of and below attempts. In
        ' each attempt, the trg flag marks the anchoring contact and the trd and trh flags mark
        ' the two extra contacts.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this piece's own sides. In the form, chiffre1g is paired with a
        ' neighbour's d-side number, chiffre1d with a g-side number and chiffre1h with a b-side
        ' number.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 8

        'commutation sur le triangle gauche du  triangle supérieur gauche
        For a = 1 To 61 Step 1
            ' Tries every name from triangle1_1 to triangle61_5 with the odd suffixes 1, 3 and 5.
            ' For each name, the For Each walks all Panel1 controls, so a name with no matching
            ' control simply finds nothing.
            For b = 1 To 5 Step 2
                ' Mid(triangle, 9, 12) skips the eight letters of "triangle", so a name like
                ' triangle12_3 yields "12_3" and the key "coul12_3d". The length 12 only caps the
                ' copy.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, because a snapped piece is
                        ' disabled below. The height test requires this piece's top to be more
                        ' than one triangle1_1 height above socle1; for example, socle1.Top 500
                        ' and a height of 50 admit Top values up to 449.
                        If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then

                            ' couleur_triangle takes couleur1 as its input, and the code reads the
                            ' answer from couleur, so couleur1 must be set before the call. The
                            ' call runs for every placed control, before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of
                            ' ctrl at the same top. For example, ctrl at Left 200, Top 100 and a
                            ' drop at Left 236, Top 95 give 236 − 230 = 6 and 95 − 100 = −5, both
                            ' within range.
                            If triangle23_6.Top - ctrl.Top <= 10 And triangle23_6.Top - ctrl.Top >= -10 And (triangle23_6.Left - (ctrl.Left + 30)) <= 10 And (triangle23_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' A d side is accepted only with colour 2 or 4. Any other value
                                ' inside the window rejects the drop at once, even if a later
                                ' control in the scan would have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre and leaves the d-side
                                    ' number in chiffred. That number is copied at once into
                                    ' chiffre2d, before a later chiffrage call can overwrite
                                    ' chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the neighbour and overlap
                                    ' checks below use strict equality instead of a tolerance.
                                    triangle23_6.Top = ctrl.Top
                                    triangle23_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' this scan applies to other pieces. The scan keeps running
                                    ' afterwards, so later controls are compared with the snapped
                                    ' position.
                                    triangle23_6.Enabled = False
                                    trg1 = 1


                                Else
                                    ' A rejected drop returns to triangle23_1's coordinates and
                                    ' leaves the handler, so no dialog appears and the counter is
                                    ' not updated.
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If

                Next
            Next
        Next
        'commutation sur le triangle inférieur droit 
        If trg1 = 1 Then
            ' The right-hand neighbour is checked only after a snap and needs exact coordinates: a
            ' placed piece at the same Top whose Left equals this piece's Left + 30, for example
            ' 230 + 30 = 260.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side faces this piece's right side, and its
                                ' colour must be 1 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle23_6.Left + 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the neighbour's number for the second
                                        ' row, where it is paired with chiffre1d, and trd1
                                        ' switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A wrong colour undoes the whole placement. The piece is
                                        ' re-enabled because the first scan already disabled it;
                                        ' left disabled, it would still count as a placed piece
                                        ' for later drops of other triangles.
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        triangle23_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
     
        ' The upper contact needs a placed piece at the same Left whose Top is 53 less than this
        ' piece's Top; for example, this piece at Top 100 needs a neighbour at Top 47. That
        ' neighbour's b side must have colour 3 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                ' Strict equality works here only because the first scan moved the
                                ' piece to an exact offset.
                                If triangle23_6.Top - 53 = ctrl3.Top And triangle23_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b is paired with chiffre1h in the third row, and
                                        ' trh1 switches that row on.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        triangle23_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next
                Next

            Next
        End If

        'reset de l'enabled du triangle 
        For h = 1 To 61
            ' The overlap check covers the even suffixes 2, 4 and 6, and a placed piece sitting at
            ' exactly this spot undoes the drop. triangle23_6 is itself in this range and was just
            ' disabled, so its own name is excluded; without that exclusion, every snap would
            ' reject itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left And ctrl4.Name <> "triangle23_6" Then

                                triangle23_6.Enabled = True
                                triangle23_6.Top = triangle23_1.Top
                                triangle23_6.Left = triangle23_1.Left
                                triangle23_6.Enabled = True

                                ' Leaving here skips the dialog and the counter even though trg1
                                ' may already be 1. The flags are cleared again on the next
                                ' release.
                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        'affichage message
        If trg1 = 1 Then
            ' A new calculseul form is created for each successful placement. Show is non-modal,
            ' so the rows are filled after the form appears.
            Dim avert As New calculseul

            avert.Show()
            ' operation selects the arithmetic: 1 adds in the given order, 2 and 4 put the larger
            ' value first by the > comparison, and 3 orders randomly. For example, with operation
            ' 2, chiffre2d 5 and chiffre1g 7 display as 7 and 5.
            If operation = 1 Then
                avert.chiffre1.Text = chiffre2d
                avert.chiffre2.Text = chiffre1g
                avert.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    avert.chiffre1.Text = chiffre2d
                    avert.chiffre2.Text = chiffre1g
                Else
                    avert.chiffre1.Text = chiffre1g
                    avert.chiffre2.Text = chiffre2d
                End If

                avert.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. Randomize reseeds from the system timer on every call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    avert.chiffre1.Text = chiffre2d
                    avert.chiffre2.Text = chiffre1g
                Else
                    avert.chiffre1.Text = chiffre1g
                    avert.chiffre2.Text = chiffre2d
                End If

                avert.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so the dividend is
                ' never the smaller operand.
                If chiffre2d > chiffre1g Then
                    avert.chiffre1.Text = chiffre2d
                    avert.chiffre2.Text = chiffre1g
                Else
                    avert.chiffre1.Text = chiffre1g
                    avert.chiffre2.Text = chiffre2d
                End If

                avert.signe1.Text = ":"

            End If

            ' The second row exists only when the right-hand neighbour matched. It pairs that
            ' neighbour's g-side number with this piece's d-side number, using the same ordering
            ' rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    avert.chiffre3.Text = chiffre3g
                    avert.chiffre4.Text = chiffre1d
                    avert.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        avert.chiffre3.Text = chiffre3g
                        avert.chiffre4.Text = chiffre1d
                    Else
                        avert.chiffre3.Text = chiffre1d
                        avert.chiffre4.Text = chiffre3g
                    End If

                    avert.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        avert.chiffre3.Text = chiffre3g
                        avert.chiffre4.Text = chiffre1d
                    Else
                        avert.chiffre3.Text = chiffre1d
                        avert.chiffre4.Text = chiffre3g
                    End If

                    avert.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        avert.chiffre3.Text = chiffre3g
                        avert.chiffre4.Text = chiffre1d
                    Else
                        avert.chiffre3.Text = chiffre1d
                        avert.chiffre4.Text = chiffre3g
                    End If

                    avert.signe2.Text = ":"
                End If
            End If

            ' The third row exists only when the upper neighbour matched, and pairs its b-side
            ' number with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    avert.chiffre5.Text = chiffre4b
                    avert.chiffre6.Text = chiffre1h
                    avert.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        avert.chiffre5.Text = chiffre4b
                        avert.chiffre6.Text = chiffre1h
                    Else
                        avert.chiffre5.Text = chiffre1h
                        avert.chiffre6.Text = chiffre4b
                    End If

                    avert.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        avert.chiffre5.Text = chiffre4b
                        avert.chiffre6.Text = chiffre1h
                    Else
                        avert.chiffre5.Text = chiffre1h
                        avert.chiffre6.Text = chiffre4b
                    End If

                    avert.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        avert.chiffre5.Text = chiffre4b
                        avert.chiffre6.Text = chiffre1h
                    Else
                        avert.chiffre5.Text = chiffre1h
                        avert.chiffre6.Text = chiffre4b
                    End If

                    avert.signe3.Text = ":"
                End If
            End If

            ' Rows without a contact show "/" and have their result box disabled, so only rows for
            ' contacts that exist can be answered.
            If trd1 = 0 Then
                avert.chiffre3.Text = "/"
                avert.chiffre4.Text = "/"
                avert.resultat2.Text = "/"
                avert.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                avert.chiffre5.Text = "/"
                avert.chiffre6.Text = "/"
                avert.resultat3.Text = "/"
                avert.resultat3.Enabled = False
            End If

            ' With no extra contact at all, the total box is disabled as well, leaving only the
            ' first row active.
            If trd1 = 0 And trh1 = 0 Then
                avert.total.Text = "/"
                avert.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x" in
            ' its two m labels. Labels of unused rows are left as calculseul sets them.
            If chiffremultiple = 1 Then
                avert.m1.Text = nombrechiffre & " " & "x"
                avert.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    avert.m3.Text = nombrechiffre & " " & "x"
                    avert.m4.Text = nombrechiffre & " " & "x"
                End If

                If trh1 = 1 Then
                    avert.m5.Text = nombrechiffre & " " & "x"
                    avert.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If


        ' This second attempt runs only when the right-of snap failed. It is the mirrored case:
        ' snapping 30 pixels left of a placed piece and checking that piece's g side.
        If trg1 = 0 Then

            'commutation sur le triangle gauche 
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Left 200, Top 100 and a drop at Left 165, Top
                                ' 108 give 165 − 170 = −5 and 8, so the piece snaps to Left 170,
                                ' Top 100.
                                If triangle23_6.Top - ctrl.Top <= 10 And triangle23_6.Top - ctrl.Top >= -10 And triangle23_6.Left - (ctrl.Left - 30) <= 10 And triangle23_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g side of the anchor is accepted with colour 1 or 4, and
                                    ' its number goes to chiffre2g for the first row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_6.Top = ctrl.Top
                                        triangle23_6.Left = ctrl.Left - 30
                                        triangle23_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If


                    Next
                Next
            Next

            'commutation sur le triangle 
            If trg2 = 1 Then
                ' The left-hand neighbour must be a placed piece exactly 30 pixels further left at
                ' the same Top, with a d side of colour 2 or 4. Its number goes to chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle23_6.Left - 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            ' The piece is re-enabled here as well, because the
                                            ' snap in this attempt already disabled it.
                                            triangle23_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The upper contact is tested exactly as in the first attempt, filling chiffre4b and
            ' trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle23_6.Top - 53 = ctrl3.Top And triangle23_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next

                Next
            End If

            'reset de l'enabled du triangle 
            For h = 1 To 61
                ' The overlap check is repeated because this attempt snapped to a different spot
                ' than the first.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left And ctrl4.Name <> "triangle23_6" Then

                                    triangle23_6.Enabled = True
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    triangle23_6.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            'affichage message résultat du calcul

            If trg2 = 1 Then
                ' The rows for this attempt are chiffre2g against chiffre1d, chiffre3d against
                ' chiffre1g, and chiffre4b against chiffre1h.
                Dim avert As New calculseul


                avert.Show()
                If operation = 1 Then
                    avert.chiffre1.Text = chiffre2g
                    avert.chiffre2.Text = chiffre1d
                    avert.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        avert.chiffre1.Text = chiffre2g
                        avert.chiffre2.Text = chiffre1d
                    Else
                        avert.chiffre1.Text = chiffre1d
                        avert.chiffre2.Text = chiffre2g
                    End If

                    avert.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        avert.chiffre1.Text = chiffre2g
                        avert.chiffre2.Text = chiffre1d
                    Else
                        avert.chiffre1.Text = chiffre1d
                        avert.chiffre2.Text = chiffre2g
                    End If

                    avert.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        avert.chiffre1.Text = chiffre2g
                        avert.chiffre2.Text = chiffre1d
                    Else
                        avert.chiffre1.Text = chiffre1d
                        avert.chiffre2.Text = chiffre2g
                    End If

                    avert.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        avert.chiffre3.Text = chiffre3d
                        avert.chiffre4.Text = chiffre1g
                        avert.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction and division again put the larger of chiffre3d and chiffre1g
                        ' first.
                        If chiffre3d > chiffre1g Then
                            avert.chiffre3.Text = chiffre3d
                            avert.chiffre4.Text = chiffre1g
                        Else
                            avert.chiffre3.Text = chiffre1g
                            avert.chiffre4.Text = chiffre3d
                        End If

                        avert.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            avert.chiffre3.Text = chiffre3d
                            avert.chiffre4.Text = chiffre1g
                        Else
                            avert.chiffre3.Text = chiffre1g
                            avert.chiffre4.Text = chiffre3d
                        End If

                        avert.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            avert.chiffre3.Text = chiffre3d
                            avert.chiffre4.Text = chiffre1g
                        Else
                            avert.chiffre3.Text = chiffre1g
                            avert.chiffre4.Text = chiffre3d
                        End If

                        avert.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        avert.chiffre5.Text = chiffre4b
                        avert.chiffre6.Text = chiffre1h
                        avert.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            avert.chiffre5.Text = chiffre4b
                            avert.chiffre6.Text = chiffre1h
                        Else
                            avert.chiffre5.Text = chiffre1h
                            avert.chiffre6.Text = chiffre4b
                        End If

                        avert.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            avert.chiffre5.Text = chiffre4b
                            avert.chiffre6.Text = chiffre1h
                        Else
                            avert.chiffre5.Text = chiffre1h
                            avert.chiffre6.Text = chiffre4b
                        End If

                        avert.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            avert.chiffre5.Text = chiffre4b
                            avert.chiffre6.Text = chiffre1h
                        Else
                            avert.chiffre5.Text = chiffre1h
                            avert.chiffre6.Text = chiffre4b
                        End If

                        avert.signe3.Text = ":"

                    End If
                End If

                ' The "/" filling works as in the first attempt, but is driven by trd2 and trh2.
                If trd2 = 0 Then
                    avert.chiffre3.Text = "/"
                    avert.chiffre4.Text = "/"
                    avert.resultat2.Text = "/"
                    avert.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    avert.chiffre5.Text = "/"
                    avert.chiffre6.Text = "/"
                    avert.resultat3.Text = "/"
                    avert.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    avert.total.Text = "/"
                    avert.total.Enabled = False
                End If

                ' The m labels follow the same rule, driven by this attempt's flags.
                If chiffremultiple = 1 Then
                    avert.m1.Text = nombrechiffre & " " & "x"
                    avert.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        avert.m3.Text = nombrechiffre & " " & "x"
                        avert.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh2 = 1 Then
                        avert.m5.Text = nombrechiffre & " " & "x"
                        avert.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If


        End If


        ' This third attempt runs only when neither side snap happened. It snaps the piece 53
        ' pixels below a placed piece at the same Left, checking that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            'commutation sur le triangle gauche
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Left 200, Top 100 and a drop at Left 204, Top
                                ' 160 give 160 − 100 − 53 = 7 and 204 − 200 = 4, so the piece
                                ' snaps to Left 200, Top 153.
                                If (triangle23_6.Top - ctrl.Top - 53) <= 10 And (triangle23_6.Top - ctrl.Top - 53) >= -10 And (triangle23_6.Left - ctrl.Left) <= 10 And (triangle23_6.Left - ctrl.Left) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle23_6.Top = ctrl.Top + 53
                                        triangle23_6.Left = ctrl.Left
                                        triangle23_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle23_6.Top = triangle23_1.Top
                                        triangle23_6.Left = triangle23_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If


                    Next
                Next
            Next

            ' From the snapped spot, the left neighbour (Left − 30, d side, colour 2 or 4) fills
            ' chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle23_6.Left - 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' The right neighbour (Left + 30, g side, colour 1 or 4) fills chiffre4g and trh3. In
            ' this attempt, the third row therefore holds a side contact, not an upper one.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle23_6.Left + 30 = ctrl3.Left And triangle23_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle23_6.Top = triangle23_1.Top
                                            triangle23_6.Left = triangle23_1.Left
                                            triangle23_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next
                    Next

                Next
            End If


            'reset de l'enabled du triangle 
            For h = 1 To 61
                ' The overlap check is repeated for the below position.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle23_6.Top = ctrl4.Top And triangle23_6.Left = ctrl4.Left And ctrl4.Name <> "triangle23_6" Then

                                    triangle23_6.Enabled = True
                                    triangle23_6.Top = triangle23_1.Top
                                    triangle23_6.Left = triangle23_1.Left
                                    triangle23_6.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            'affichage message résultat calcul

            If trg3 = 1 Then
                ' The rows for this attempt are chiffre2b with chiffre1h, chiffre3d with
                ' chiffre1g, and chiffre4g with chiffre1d.
                Dim avert As New calculseul


                avert.Show()

                If operation = 1 Then
                    avert.chiffre1.Text = chiffre2b
                    avert.chiffre2.Text = chiffre1h
                    avert.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        avert.chiffre1.Text = chiffre2b
                        avert.chiffre2.Text = chiffre1h
                    Else
                        avert.chiffre1.Text = chiffre1h
                        avert.chiffre2.Text = chiffre2b
                    End If

                    avert.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        avert.chiffre1.Text = chiffre2b
                        avert.chiffre2.Text = chiffre1h
                    Else
                        avert.chiffre1.Text = chiffre1h
                        avert.chiffre2.Text = chiffre2b
                    End If

                    avert.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        avert.chiffre1.Text = chiffre2b
                        avert.chiffre2.Text = chiffre1h
                    Else
                        avert.chiffre1.Text = chiffre1h
                        avert.chiffre2.Text = chiffre2b
                    End If

                    avert.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        avert.chiffre3.Text = chiffre3d
                        avert.chiffre4.Text = chiffre1g
                        avert.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            avert.chiffre3.Text = chiffre3d
                            avert.chiffre4.Text = chiffre1g
                        Else
                            avert.chiffre3.Text = chiffre1g
                            avert.chiffre4.Text = chiffre3d
                        End If

                        avert.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            avert.chiffre3.Text = chiffre3d
                            avert.chiffre4.Text = chiffre1g
                        Else
                            avert.chiffre3.Text = chiffre1g
                            avert.chiffre4.Text = chiffre3d
                        End If

                        avert.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            avert.chiffre3.Text = chiffre3d
                            avert.chiffre4.Text = chiffre1g
                        Else
                            avert.chiffre3.Text = chiffre1g
                            avert.chiffre4.Text = chiffre3d
                        End If

                        avert.signe2.Text = ":"
                    End If
                End If

                ' The third row here uses chiffre4g and chiffre1d, unlike the other attempts,
                ' which use chiffre4b and chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        avert.chiffre5.Text = chiffre4g
                        avert.chiffre6.Text = chiffre1d
                        avert.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            avert.chiffre5.Text = chiffre4g
                            avert.chiffre6.Text = chiffre1d
                        Else
                            avert.chiffre5.Text = chiffre1d
                            avert.chiffre6.Text = chiffre4g
                        End If

                        avert.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            avert.chiffre5.Text = chiffre4g
                            avert.chiffre6.Text = chiffre1d
                        Else
                            avert.chiffre5.Text = chiffre1d
                            avert.chiffre6.Text = chiffre4g
                        End If

                        avert.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            avert.chiffre5.Text = chiffre4g
                            avert.chiffre6.Text = chiffre1d
                        Else
                            avert.chiffre5.Text = chiffre1d
                            avert.chiffre6.Text = chiffre4g
                        End If

                        avert.signe3.Text = ":"
                    End If
                End If

                ' Missing contacts are filled with "/" and their result boxes disabled, using this
                ' attempt's flags.
                If trd3 = 0 Then
                    avert.chiffre3.Text = "/"
                    avert.chiffre4.Text = "/"
                    avert.resultat2.Text = "/"
                    avert.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    avert.chiffre5.Text = "/"
                    avert.chiffre6.Text = "/"
                    avert.resultat3.Text = "/"
                    avert.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    avert.total.Text = "/"
                    avert.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    avert.m1.Text = nombrechiffre & " " & "x"
                    avert.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        avert.m3.Text = nombrechiffre & " " & "x"
                        avert.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh3 = 1 Then
                        avert.m5.Text = nombrechiffre & " " & "x"
                        avert.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If

        ' When no attempt snapped, the piece returns to triangle23_1's spot. Enabled is left
        ' unchanged, since only a snap clears it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_6.Top = triangle23_1.Top
            triangle23_6.Left = triangle23_1.Left
        End If

        ' This point is reached with a flag set only when the placement passed every colour and
        ' overlap check, because each rejection leaves through Exit Sub. The new count is then
        ' shown as text in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
