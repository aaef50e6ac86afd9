' Handles a mouse release on the triangle3_1 piece in Panel1. A right-button release swaps it for
' triangle3_2. Any other release tries to snap it next to a placed even-named piece, in this
' order: to its right, then to its left, then above it. A snap needs the touching edge's colour
' code to match. That code is read through couleur_triangle after couleur1 is set. After a snap,
' the remaining edges are compared with pieces at fixed offsets of 30 and 53 pixels. A colour
' mismatch or an overlap puts triangle3_1 back on triangle3_2's position and leaves the handler. A
' valid snap opens one calculseul form with an arithmetic row per matched edge and raises the
' placed-piece counter. The handler shares state through class fields such as the trg, trd and trh
' flags, couleur, chiffre and operation.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on each mouse release over triangle3_1. Every Exit Sub below leaves before the counter
    ''' update at the end. So compteurtriangle goes up only when a release places the piece with no
    ''' colour mismatch and no overlap.
    ''' </summary>
    Private Sub triangle3_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_1.MouseUpEvent
        ' Button 2 is the right button. It hides this piece and brings triangle3_2 to the front, and
        ' the placement checks below do not run for triangle3_1.
        If e.button = 2 Then
            triangle3_1.Visible = False
            triangle3_2.Visible = True
            triangle3_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Other buttons apart from 2 still run the
        ' placement checks but leave the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are zeroed on every release. trg1, trg2 and trg3 mark which of the
        ' three snap attempts succeeded. The trd and trh flags mark which extra edges matched. The
        ' form-filling code reads them to decide which rows get numbers and which get '/'.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Each form variable is created only inside its own branch. The second attempt runs only
        ' when trg1 is 0, and the third only when trg1 and trg2 are both 0. So at most one
        ' calculseul form opens per release.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' These are fixed values for triangle3_1's own edges. When the forms are filled, chiffre1g
        ' is paired with a neighbour's d value, chiffre1d with a g value and chiffre1b with an h
        ' value.
        chiffre1g = 7
        chiffre1d = 6
        chiffre1b = 1
        ' First attempt. Build the names triangleN_2, triangleN_4 and triangleN_6 for N from 1 to
        ' 61, which is 183 names, and look each one up.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every control in Panel1 is walked for each name. A name with no matching control
                ' is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, matching how triangle3_1
                        ' is disabled once it snaps. The height test keeps only pieces whose top
                        ' is more than one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of 'triangle', so
                            ' triangle12_4 gives couleur1 = 'coul12_4d'. The count of 12 only caps
                            ' the length. The d key is the one checked for a piece that will sit
                            ' left of triangle3_1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 already set, and the test
                            ' below reads couleur after it returns.
                            couleur_triangle()
                            ' Snap window: triangle3_1 must be within 10 pixels, both across and
                            ' down, of the spot 30 pixels right of the control. Example: a control
                            ' at Left 100, Top 200 and triangle3_1 at Left 135, Top 195 give
                            ' offsets 5 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle3_1.Top - ctrl.Top <= 10 And triangle3_1.Top - ctrl.Top >= -10 And triangle3_1.Left - (ctrl.Left + 30) <= 10 And triangle3_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 are accepted on this edge. Any other code inside
                                ' the window rejects the drop outright instead of moving on to the
                                ' other directions.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre set to the same key as
                                    ' couleur1, and its result is read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The alignment is exact after the snap. The neighbour tests
                                    ' that follow depend on this because they compare positions
                                    ' with '=' rather than a window.
                                    triangle3_1.Top = ctrl.Top
                                    triangle3_1.Left = ctrl.Left + 30
                                    ' Disabling triangle3_1 makes it pass the same Enabled = False
                                    ' test these scans use for placed pieces.
                                    triangle3_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a mismatch the piece goes back onto triangle3_2's
                                    ' position and nothing else is checked.
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second edge for the first attempt: a placed piece exactly 30 pixels to the right at the
        ' same Top. It is read through its g key and accepted on codes 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_1.Left + 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of calcul1, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here also re-enables triangle3_1. This undoes
                                        ' the Enabled = False set at the snap, so the piece is not
                                        ' left counting as placed.
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        triangle3_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third edge: a placed piece exactly 53 pixels lower at the same Left. It is read through
        ' its h key and accepted on codes 1 or 4. chiffre4h feeds the third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle3_1.Top + 53 = ctrl3.Top And triangle3_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        triangle3_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check, run whether or not a snap happened. It scans the odd names triangleN_1,
        ' triangleN_3 and triangleN_5. If a placed one sits at exactly triangle3_1's Top and Left,
        ' the drop is undone. triangle3_1 is excluded because it is itself one of the names
        ' scanned.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                triangle3_1.Enabled = True
                                triangle3_1.Top = triangle3_2.Top
                                triangle3_1.Left = triangle3_2.Left
                                triangle3_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Builds the exercise form for the snap beside a left-hand piece. Row 1 always gets
        ' numbers because trg1 = 1 means that piece's edge matched.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            ' operation picks the sign. 1 adds, 2 subtracts with the larger value first, 3
            ' multiplies in random order, and 4 divides with the larger value first. Example with
            ' chiffre2d = 3 and chiffre1g = 7: operation 2 shows 7 - 3 and operation 4 shows 7 :
            ' 3.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Equal values fall to the Else branch, so chiffre1g is shown first. The pair is
                ' the same either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
                ' or 2. A result of 1 keeps the neighbour's value first, and 2 swaps the order.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Second row: chiffre3g from the right-hand neighbour against this piece's chiffre1d,
            ' under the same sign and ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Third row: chiffre4h from the piece below against chiffre1b, again under the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' An unmatched edge gets '/' in both operands and in its result box. The result box is
            ' also disabled, so nothing can be entered for that row.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' When only the first row is in use, the total box is also blanked with '/' and
            ' disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels are prefixed with nombrechiffre
            ' followed by ' x'. Rows 2 and 3 get the prefix only if their edge matched.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second attempt, only when the first did not snap: place triangle3_1 30 pixels left of a
        ' placed even-named piece. That piece is read through its g key and accepted on codes 2 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, now around ctrl.Left - 30. Example: a
                                ' control at Left 100, Top 200 and triangle3_1 at Left 62, Top 208
                                ' give offsets -8 and 8, so the piece snaps to Left 70, Top 200.
                                If triangle3_1.Top - ctrl.Top <= 10 And triangle3_1.Top - ctrl.Top >= -10 And triangle3_1.Left - (ctrl.Left - 30) <= 10 And triangle3_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_1.Top = ctrl.Top
                                        triangle3_1.Left = ctrl.Left - 30
                                        triangle3_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. This handler never
                                        ' sets it back, so the value carries across releases.
                                        gauche = 1
                                    Else
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Other side of the left-side snap: a placed piece exactly 30 pixels further left with
            ' a d code of 3 or 4. It supplies chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_1.Left - 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece 53 pixels below is checked as in the first attempt, filling chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle3_1.Top + 53 = ctrl3.Top And triangle3_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated so that a left-side snap onto an occupied spot is also
            ' undone.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                    triangle3_1.Enabled = True
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                    triangle3_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul2 pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g in row 2
            ' and chiffre4h with chiffre1b in row 3. It uses the same operation rules as calcul1.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are filled with '/' and their boxes disabled, just as for
                ' calcul1.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, only when neither side snap happened: place triangle3_1 directly above a
        ' placed even-named piece. That piece is read through its h key and accepted on codes 1 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Window test for the spot 53 pixels above the control: Top -
                                ' ctrl.Top + 53 must be within 10 either way. Example: a control
                                ' at Top 300, Left 100 and triangle3_1 at Top 250, Left 104 give 3
                                ' and 4, so the piece snaps to Top 247, Left 100.
                                If triangle3_1.Top - ctrl.Top + 53 <= 10 And triangle3_1.Top - ctrl.Top + 53 >= -10 And triangle3_1.Left - ctrl.Left <= 10 And triangle3_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top is set 53 pixels above the control so that the
                                        ' exact-offset neighbour tests that follow line up.
                                        triangle3_1.Top = ctrl.Top - 53
                                        triangle3_1.Left = ctrl.Left
                                        triangle3_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_1.Top = triangle3_2.Top
                                        triangle3_1.Left = triangle3_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A neighbour exactly 30 pixels to the left, read through its d key with codes 3 or 4,
            ' supplies chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_1.Left - 30 = ctrl2.Left And triangle3_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 pixels to the right, read through its g key with codes 2 or
            ' 4, supplies chiffre3g. It also sets trd3, so a neighbour on either side turns on row
            ' 2 of calcul3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_1.Left + 30 = ctrl3.Left And triangle3_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle3_1.Top = triangle3_2.Top
                                            triangle3_1.Left = triangle3_2.Left
                                            triangle3_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs once more, now for the position above the control.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_1.Top = ctrl4.Top And triangle3_1.Left = ctrl4.Left And ctrl4.Name <> "triangle3_1" Then
                                    triangle3_1.Enabled = True
                                    triangle3_1.Top = triangle3_2.Top
                                    triangle3_1.Left = triangle3_2.Left
                                    triangle3_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul3 pairs chiffre2h with chiffre1b in row 1 and chiffre3d with chiffre1g in row
            ' 2, under the same operation rules.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Rows whose flag is still 0 get '/' in their operands and result box, and that
                ' box is disabled, as in the other forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no attempt snapped, triangle3_1 returns to triangle3_2's position. This is the same
        ' reset used for rejections.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_1.Top = triangle3_2.Top
            triangle3_1.Left = triangle3_2.Left
        End If
        ' A set flag here means a placement completed without any early exit. The count goes up by
        ' one and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
