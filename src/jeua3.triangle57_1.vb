' Handles the release of the draggable piece triangle57_1 on a board of triangle controls inside
' Panel1. A right click swaps it for triangle57_2, while a left release tries to snap it next to a
' piece that has been disabled to mark it as placed. Three placement attempts run in a fixed
' order: to the right of a piece, then to its left, then above it. Each later attempt runs only if
' the earlier ones did not snap, and each checks the pieces touching the new slot by asking
' couleur_triangle for a side code and chiffrage for that side's number, both through shared form
' fields. A successful placement opens a calculseul window filled with number pairs and the
' operator chosen by operation, then increases a counter; a rejection sends the piece back to
' where triangle57_2 sits.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works entirely through form-level state. The tr* flags and chiffre* values set here are read
    ''' again further down the same call, nothing is returned, and the handler leaves early through
    ''' Exit Sub whenever a placement is rejected.
    ''' </summary>
    Private Sub triangle57_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_1.MouseUpEvent

        ' A right click swaps in triangle57_2 and brings it to the front. The rest of the handler
        ' does not run afterwards.
        If e.button = 2 Then
            triangle57_1.Visible = False
            triangle57_2.Visible = True
            triangle57_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button value that is not 2 leaves the
        ' flag as it is but still goes through the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The nine flags must start at 0 because later branches and the final counter test read
        ' them. trg1, trg2 and trg3 mark which attempt snapped the piece (right of a piece, left
        ' of it, above it), trd* marks a matched side neighbour, and trh* marks a matched
        ' neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed numbers on the dragged piece's three sides. chiffre1g is paired with a d
        ' value from a piece on its left, chiffre1d with a g value from a piece on its right, and
        ' chiffre1b with the h value of the piece 53 px below it.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 3

        ' First attempt. It scans the even-numbered names triangle1_2 through triangle61_6, which
        ' is 183 names, and walks Panel1.Controls once for each name, so the cost is names times
        ' controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls holds only the panel's direct children, so a piece hosted in any other
                ' container is never found by these scans.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, and only those above
                        ' socle1.Top minus one piece height. For example, if socle1.Top were 500
                        ' and triangle1_1.Height 53, any piece whose Top is 447 or more is
                        ' skipped.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) skips the 8 characters of "triangle". For
                            ' triangle12_4 it yields "12_4", so couleur1 becomes "coul12_4d"; the
                            ' length of 12 just takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The code relies on couleur_triangle turning couleur1 into the
                            ' couleur value tested below, so couleur1 must be assigned first.
                            couleur_triangle()
                            ' This is the snap tolerance: the drop must lie within 10 px,
                            ' inclusive, of the slot at ctrl.Left + 30 and the same Top. With ctrl
                            ' at Left 100 and Top 200, a drop at Left 137 and Top 195 gives
                            ' differences of 7 and -5 and snaps; a drop at Left 141 gives 11 and
                            ' does not.
                            If triangle57_1.Top - ctrl.Top <= 10 And triangle57_1.Top - ctrl.Top >= -10 And triangle57_1.Left - (ctrl.Left + 30) <= 10 And triangle57_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' For this right-side snap, the placed piece's d code may be any
                                ' value from 1 to 4. Any other code rejects the drop, sends the
                                ' piece home and ends the handler, so no form or counter update
                                ' follows.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage follows the same pattern as couleur_triangle: the
                                    ' name goes in through chiffre and the number is read back
                                    ' from chiffred. That number is saved into chiffre2d for the
                                    ' first row of the form built later.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact slot and disabled, which
                                    ' makes it count as placed for the neighbour and overlap
                                    ' scans. The loop keeps scanning after a match, and later
                                    ' checks use this new position.
                                    triangle57_1.Top = ctrl.Top
                                    triangle57_1.Left = ctrl.Left + 30
                                    triangle57_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A rejected drop goes back to triangle57_2's position. The
                                    ' neighbour checks, the form and the counter are all skipped.
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This is the right-hand neighbour check, made once the piece sits in a fixed slot. A
        ' disabled even-named control exactly 30 px to its right at the same Top must show a g
        ' code of 3 or 4. An exact match is required here, unlike the 10 px tolerance used for the
        ' snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is looked up, which is the side facing
                                ' the piece's own d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle57_1.Left + 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This mismatch happens after the piece was already
                                        ' snapped and disabled. The undo therefore also re-enables
                                        ' it so it can be dragged again, and no form is shown.
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        triangle57_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the check for a neighbour below. A disabled control exactly 53 px below the
        ' piece at the same Left must show an h code of 2 or 4; its number goes into chiffre4h and
        ' sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle57_1.Top + 53 = ctrl3.Top And triangle57_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side neighbour, a wrong code below undoes
                                        ' the whole placement, including the disabling.
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        triangle57_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard runs even when nothing snapped. It scans the odd-numbered names
        ' triangle1_1, _3 and _5 up to triangle61_5 for a disabled control at exactly the same Top
        ' and Left. The piece itself is excluded by name because, once snapped and disabled, it
        ' would always match itself. Any hit undoes the placement and ends the handler.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then
                                triangle57_1.Enabled = True
                                triangle57_1.Top = triangle57_2.Top
                                triangle57_1.Left = triangle57_2.Left
                                triangle57_1.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        'on affiche le nouveau triangle

        If trg1 = 1 Then
            ' A new calculseul is created for each successful placement. Show is non-modal, so the
            ' handler keeps filling the fields of the window that is already visible.
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            ' Row 1 pairs the left piece's d number with chiffre1g, and operation picks the
            ' operator. Value 1 adds in the given order, 2 subtracts, 3 multiplies in a random
            ' order and 4 divides. Any other value leaves row 1 and its sign untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' chiffre2d goes first only when it compares greater. With chiffre1g = 1,
                ' chiffre2d = 4 shows 4 - 1, while chiffre2d = 0 or 1 shows 1 first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) maps Rnd's range
                ' of [0, 1) onto 1 or 2. For example, Rnd = 0.73 gives Int(2.46) = 2, which puts
                ' chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, so the value that compares
                ' greater is shown as the dividend.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 appears only when a right-hand neighbour matched. It pairs that neighbour's g
            ' number with chiffre1d under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own order, so rows 1 and 2 can come out in
                    ' different orders within one form.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If

            End If

            ' Row 3 needs the matched neighbour below and pairs its h number with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour are blanked with "/" and their result boxes are disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when row 1 is the sole pair. With at least one more
            ' row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a filled row gets a label made of
            ' nombrechiffre followed by " x", for example "3 x" when nombrechiffre is 3. Rows that
            ' were blanked keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If


        ' Second attempt, which runs only when the first one did not snap. It repeats the scan but
        ' aims at the slot 30 px left of a placed piece, and that piece's g side is checked.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 px tolerance is applied around ctrl.Left - 30. With
                                ' ctrl at Left 100, drops from Left 60 through 80 snap to Left 70.
                                If triangle57_1.Top - ctrl.Top <= 10 And triangle57_1.Top - ctrl.Top >= -10 And triangle57_1.Left - (ctrl.Left - 30) <= 10 And triangle57_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Only g codes 3 and 4 allow a piece on the left; any other
                                    ' code rejects the drop and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_1.Top = ctrl.Top
                                        triangle57_1.Left = ctrl.Left - 30
                                        triangle57_1.Enabled = False
                                        trg2 = 1
                                        ' gauche records that this left-side path was taken;
                                        ' nothing in this handler reads it.
                                        gauche = 1

                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This is the left-hand neighbour check. A disabled control exactly 30 px to the left
            ' may show any d code from 1 to 4; its number becomes chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_1.Left - 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The check for a neighbour below uses the same 53 px offset and h codes 2 or 4 as the
            ' first attempt, and writes the shared chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle57_1.Top + 53 = ctrl3.Top And triangle57_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap guard as after the first attempt is applied to the position this
            ' attempt produced.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then
                                    triangle57_1.Enabled = True
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    triangle57_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'on affiche le nouveau triangle

            If trg2 = 1 Then
                ' This form is for a left-side placement. Row 1 pairs the right piece's g number
                ' with chiffre1d, row 2 pairs the left neighbour's d number with chiffre1g, and
                ' row 3 pairs the neighbour below with chiffre1b. All rows use the operator rules
                ' of the first form.
                Dim calculseul2 As New calculseul()
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row 3 is filled only when trh2 shows that chiffre4h was written during this
                ' attempt. Otherwise whatever value the field holds is not displayed.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and disabled exactly as in the first form.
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

                ' The multiplier labels follow the same rule as in the first form: rows 2 and 3
                ' are labelled only when their neighbour matched.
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

        ' Third attempt, which runs only when neither side snap happened. It looks for a placed
        ' piece about 53 px below the drop point whose h code is 2 or 4, and moves the piece
        ' directly above it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test reads as (Top + 53) - ctrl.Top lying within ±10. With
                                ' ctrl at Top 300, drops from Top 237 through 257 snap, and the
                                ' piece is then set to Top 247 with the same Left as ctrl.
                                If triangle57_1.Top - ctrl.Top + 53 <= 10 And triangle57_1.Top - ctrl.Top + 53 >= -10 And triangle57_1.Left - ctrl.Left <= 10 And triangle57_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle57_1.Top = ctrl.Top - 53
                                        triangle57_1.Left = ctrl.Left
                                        triangle57_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' These are the side neighbours of the raised piece. A control exactly 30 px to the
            ' left gives a d number in chiffre3d, with any code from 1 to 4 accepted.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle57_1.Left - 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A control exactly 30 px to the right must show a g code of 3 or 4. Its number goes
            ' into chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle57_1.Left + 30 = ctrl3.Left And triangle57_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' Both side checks of this attempt write trd3, so a
                                            ' match on either side sets it.
                                            trd3 = 1
                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard runs once more for the raised position, again excluding the piece
            ' itself by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then
                                    triangle57_1.Enabled = True
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    triangle57_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'on affiche le nouveau triangle

            If trg3 = 1 Then
                ' This form is for a placement above a piece. Row 1 pairs the lower piece's h
                ' number with chiffre1b, and row 2 is filled from chiffre3d and chiffre1g whenever
                ' trd3 is set.
                Dim calculseul3 As New calculseul()
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same random ordering as the other multiplication rows: Int(2 *
                    ' Rnd() + 1) gives 1 or 2.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matched neighbour are blanked, and the total is disabled when
                ' only row 1 remains, as in the other forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                ' The multiplier labels are applied with the same per-row conditions as in the
                ' other two forms.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        'on compte les triangles

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows by one for each successful placement, whichever attempt made it.
            ' Rejected drops return early and never reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' on replace le triangle de départ

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt snapped and nothing rejected the drop, so the piece is simply sent back
            ' to triangle57_2's position. It is still enabled, because only a snap disables it.
            triangle57_1.Top = triangle57_2.Top
            triangle57_1.Left = triangle57_2.Left
        End If

    End Sub

End Class
