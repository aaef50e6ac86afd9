' Decides where a dragged triangle piece lands when the mouse is released over it, and turns a
' valid landing into arithmetic exercises. It looks in Panel1 for an already placed, disabled
' piece to snap against. It tries the spot to that piece's right first, then its left, then above
' it, and accepts a spot only if the edge colour code fetched through couleur_triangle fits; the
' edge number then comes from chiffrage. After snapping it looks for exact contact with further
' placed pieces and rejects a landing that coincides with another placed piece. A successful
' landing opens a new calculseul form that pairs this piece's edge numbers with its neighbours'
' under the current operation, and bumps a counter; all working values are class fields shared
' with those helpers, so couleur1 and chiffre must be set before each call and the result read
' straight after.
Imports AxTransPicture
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each way out of this handler either leaves triangle22_1 at coordinates copied from a placed
    ''' piece or moves it back to the position of triangle22_2. The one exception is the right-click
    ''' swap, which changes visibility without moving anything.
    ''' </summary>
    Private Sub triangle22_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_1.MouseUpEvent
        ' Right-button release hides triangle22_1 and shows triangle22_2 on top. The snap search
        ' below does not run for triangle22_1.
        If e.button = 2 Then
            triangle22_1.Visible = False
            triangle22_2.Visible = True
            ' BringToFront puts triangle22_2 above its sibling controls so that it is not drawn
            ' behind pieces that overlap it.
            triangle22_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Every button but the right one then goes
        ' through the same snap search.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release because they are fields and would otherwise
        ' carry over from the previous drop. trg1, trg2 and trg3 record which of the three snap
        ' directions succeeded; trd* and trh* record the extra contacts that decide which exercise
        ' rows get filled.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are this piece's own edge numbers. The code pairs 5 with a piece on its left, 2
        ' with a piece on its right and 6 with a piece touching its bottom; this is traced from
        ' the offsets used in the searches below.
        chiffre1g = 5 : chiffre1d = 2 : chiffre1b = 6
        ' The search builds 61 x 3 = 183 candidate names (only the even suffixes 2, 4 and 6) and
        ' compares each one against every control in Panel1. The cost therefore grows with the
        ' number of controls on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Builds a name such as "triangle17_4" for a = 17 and b = 4. If no control has
                ' that name, it is skipped silently.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, because that is the state a
                        ' piece is put in once it is locked in place. The anchor's Top must also
                        ' be above socle1 by more than one triangle height. For example, with
                        ' socle1.Top = 500 and triangle1_1.Height = 50, only anchors with Top
                        ' below 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 drops the eight letters of "triangle",
                            ' and the length 12 simply takes the rest of the name. So
                            ' "triangle17_4" yields "coul17_4d": the key for the anchor's edge
                            ' that faces a piece placed to its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1 as set on the line above, and
                            ' its answer is taken from couleur on the next lines. Swapping these
                            ' steps would test the colour of the previous candidate.
                            couleur_triangle()
                            ' This is a tolerance box of plus or minus 10 pixels on both axes
                            ' around the point (ctrl.Left + 30, ctrl.Top). Example: an anchor at
                            ' Left 100, Top 200 has its target at 130, 200. A drop at Left 137,
                            ' Top 195 gives 7 and -5 and matches, while a drop at Left 141 gives
                            ' 11 and is ignored.
                            If triangle22_1.Top - ctrl.Top <= 10 And triangle22_1.Top - ctrl.Top >= -10 And triangle22_1.Left - (ctrl.Left + 30) <= 10 And triangle22_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 accept a piece on this side. Any other code, once
                                ' the position has matched, rejects the drop outright instead of
                                ' trying the other directions.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre and leaves the number in chiffred.
                                    ' It is copied into chiffre2d at once because later calls
                                    ' reuse chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is needed because the
                                    ' neighbour searches that follow compare positions with strict
                                    ' equality. Disabling the piece marks it as placed, the same
                                    ' state these scans look for in other pieces.
                                    triangle22_1.Top = ctrl.Top : triangle22_1.Left = ctrl.Left + 30 : triangle22_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle22_2's
                                    ' position, which this handler uses as the return spot. Exit
                                    ' Sub skips the counter update and the exercise form.
                                    triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A second contact is looked for only after a snap, because it relies on the exact
        ' coordinates set at the snap.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix selects the neighbour's edge that faces a piece
                                ' on its left, since this neighbour lies to the right of
                                ' triangle22_1.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match must be exact, with no tolerance. Example: after a
                                ' snap to Left 130, Top 200, only a placed piece at exactly Left
                                ' 160, Top 200 counts.
                                If triangle22_1.Left + 30 = ctrl2.Left And triangle22_1.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept contact on this side. On a mismatch the
                                    ' whole placement is undone, including re-enabling the piece
                                    ' so it can be dragged again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : triangle22_1.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' A piece directly below also counts as a contact. It is found only after a snap, using
        ' the same exact-coordinate rule.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The "h" suffix selects the edge of the lower piece that touches
                                ' this piece's bottom.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The lower piece must sit exactly 53 pixels lower at the same
                                ' Left. For example, a snap at Top 200 needs a placed piece at Top
                                ' 253.
                                If triangle22_1.Top + 53 = ctrl3.Top And triangle22_1.Left = ctrl3.Left Then
                                    ' Codes 1 and 4 accept contact from above; any other code
                                    ' undoes the placement and re-enables the piece.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : triangle22_1.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check scans the odd suffixes 1, 3 and 5 instead of the even ones searched
        ' above. It runs whether or not a snap happened. If a placed piece sits at exactly the
        ' same Top and Left, the landing is refused.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle22_1 has an odd suffix itself, so it would always match its
                            ' own position without the name test.
                            If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
                                triangle22_1.Enabled = True : triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left
                                triangle22_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul instance is created and shown for each accepted placement. Its first
        ' row always holds the anchor pair; the second and third rows depend on trd1 and trh1.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' Starting Timer2 and setting valide to "1" are done in the same step that opens the
            ' form.
            Timer2.Enabled = True : valide.Text = "1"
            ' operation selects the exercise. 1 shows an addition with the anchor's number first.
            ' 2 shows a subtraction with the larger number first, so 3 and 5 become 5 - 3. 3 shows
            ' a multiplication in random order. 4 shows a division with the larger number first.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
                ' or 2. For example, Rnd = 0.7 gives 2.4 and then 2, which puts this piece's
                ' number first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Putting the larger number first keeps the dividend at least as big as the
                ' divisor; for example, 2 and 6 show as 6 : 2. It does not make the quotient
                ' whole.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's number with this piece's value 2,
            ' using the same order rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower piece's number with this piece's value 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no contact is filled with "/" and its answer box is disabled so that it
            ' cannot be answered.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/" : calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/" : calculseul.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, so a form with only one
            ' exercise has no total to fill in.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/" : calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". Rows without a contact keep their
            ' labels unchanged.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The left-side placement is tried only when the right-side search found no anchor. It
        ' mirrors that search with every horizontal offset reversed.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "g" key is used because triangle22_1 would sit on the
                                ' anchor's left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target point is now ctrl.Left - 30. Example: an anchor at
                                ' Left 100 accepts a drop with Left from 60 to 80.
                                If triangle22_1.Top - ctrl.Top <= 10 And triangle22_1.Top - ctrl.Top >= -10 And triangle22_1.Left - (ctrl.Left - 30) <= 10 And triangle22_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_1.Top = ctrl.Top : triangle22_1.Left = ctrl.Left - 30 : triangle22_1.Enabled = False
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never clears it.
                                        trg2 = 1 : gauche = 1
                                    Else
                                        triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This neighbour search looks for a placed piece exactly 30 pixels to the left; its
            ' "d" edge is checked against codes 2 or 4 and its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_1.Left - 30 = ctrl2.Left And triangle22_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : triangle22_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-contact test is the same as in the first placement and writes the same
            ' chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle22_1.Top + 53 = ctrl3.Top And triangle22_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : triangle22_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same exact-overlap refusal as in the first placement, applied to the
            ' left-side snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
                                    triangle22_1.Enabled = True : triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left
                                    triangle22_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's "g" number with this piece's value 2, and the
            ' second row pairs the left neighbour's number with the value 5.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True : valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/" : calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/" : calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/" : calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The placement above an anchor is tried only when neither side search found one. Here the
        ' piece snaps 53 pixels above the anchor at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression Top - ctrl.Top + 53 measures the distance to the
                                ' point 53 pixels above the anchor. Example: for an anchor at Top
                                ' 300 the target is 247, and a drop at Top 252 gives 5 and passes.
                                If triangle22_1.Top - ctrl.Top + 53 <= 10 And triangle22_1.Top - ctrl.Top + 53 >= -10 And triangle22_1.Left - ctrl.Left <= 10 And triangle22_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "h" key must be 1 or 4 for a piece to rest on
                                    ' top of it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle22_1.Top = (ctrl.Top) - 53 : triangle22_1.Left = ctrl.Left : triangle22_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A left neighbour at exactly Left - 30 is checked through its "d" key, and a match
            ' sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_1.Left - 30 = ctrl2.Left And triangle22_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : triangle22_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A right neighbour at exactly Left + 30 is checked through its "g" key. A match also
            ' sets trd3, the same flag as the left-neighbour search.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle22_1.Left + 30 = ctrl3.Left And triangle22_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left : triangle22_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same exact-overlap refusal as in the other two placements.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_1.Top = ctrl4.Top And triangle22_1.Left = ctrl4.Left And ctrl4.Name <> "triangle22_1" Then
                                    triangle22_1.Enabled = True : triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left
                                    triangle22_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the anchor's "h" number with this piece's value 6.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                Timer2.Enabled = True : valide.Text = "1"
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/" : calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/" : calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/" : calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up once per accepted placement, however many contacts were found.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no anchor matched in any direction, the piece goes back to triangle22_2's position.
        ' Its Enabled state is left as it was, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_1.Top = triangle22_2.Top : triangle22_1.Left = triangle22_2.Left
        End If

    End Sub
End Class
