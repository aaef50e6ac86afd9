' Handles the mouse release on the triangle piece triangle23_6 inside Panel1. A right click swaps
' it for triangle23_1; a left release tries to attach it to a triangle already placed, which is a
' disabled control named "triangle" & number & "_" & odd suffix. Three placements are tried in a
' fixed, exclusive order: to the right of a placed triangle, then to its left, then below it. The
' first contact fixes the position, and the piece's two other sides are then checked for exact
' contacts. Each contact is accepted only if couleur, read after couleur_triangle runs on the
' neighbour's side name, matches that side's code or is 4. A mismatch, or landing on an
' even-suffixed placed piece, sends it back to triangle23_1's position. After a successful attach,
' a new calculseul form gets one arithmetic row per touching side, and the placement counter goes
' up.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every outcome of a drop is decided here, in one pass. The exit points are either a return to
    ''' triangle23_1's coordinates, which act as this piece's home position, or a snapped, disabled
    ''' piece plus a calculseul form.
    ''' </summary>
    Private Sub triangle23_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_6.MouseUpEvent
        ' Button code 2 is the right button. It hides this piece, shows triangle23_1 and puts it
        ' on top so it is not covered by other controls. It exits before any placement logic, so a
        ' right click never attaches or counts a piece.
        If e.button = 2 Then
            triangle23_6.Visible = False
            triangle23_1.Visible = True
            triangle23_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the shared drag flag. Any other button that is not 2 still
        ' runs the placement checks below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release, because they are not declared in this
        ' handler and would otherwise still hold the result of an earlier drop. The flag groups 1,
        ' 2 and 3 match the three placement cases tried in order below.
        trg1 = 0 'triangle de gauche : idem : pour savoir si triangle posé au bon endroit
        trd1 = 0 'triangle de droite
        trh1 = 0 'triangle du haut
        trg2 = 0 'triangle de gauche sans socle
        trd2 = 0 'triangle de droite sans socle
        trh2 = 0 'triangle du haut sans socle
        trg3 = 0 'triangle de gauche entre socles
        trd3 = 0 'triangle de droite entre socles
        trh3 = 0 'triangle du haut entre socles
        ' These are this piece's own edge numbers: 7 on the left side, 3 on the right side and 8
        ' on the top side. Each arithmetic row pairs one of them with the number read from the
        ' neighbour side it touches.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 8
        ' The candidate neighbours are built by name: numbers 1 to 61 with suffixes 1, 3 and 5,
        ' which gives up to 183 names. For each name every control in Panel1 is scanned, so a name
        ' with no control simply produces no match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed triangle. The drop only
                        ' counts if this piece's Top is more than one triangle height above
                        ' socle1's Top. For example, with socle1.Top = 400 and a height of 53, Top
                        ' must be below 347.
                        If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. For example, "triangle12_3" gives "12_3", so couleur1
                            ' becomes "coul12_3d", the name of the neighbour's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The couleur value tested below is the one present after this call,
                            ' made with couleur1 naming the side being examined.
                            couleur_triangle()
                            ' This accepts a drop within 10 pixels either way of the slot directly
                            ' to the right of the neighbour (Left + 30, same Top). For a neighbour
                            ' at (100, 200), a drop at Left 138 gives 8 and is accepted; a drop at
                            ' Left 143 gives 13 and is rejected.
                            If triangle23_6.Top - ctrl.Top <= 10 And triangle23_6.Top - ctrl.Top >= -10 And (triangle23_6.Left - (ctrl.Left + 30) <= 10 And triangle23_6.Left - (ctrl.Left + 30) >= -10) Then '=30
                                ' The neighbour's right side must have colour 2 or the value 4 for
                                ' this piece's left side to attach. Any other colour rejects the
                                ' drop at once.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' After chiffrage runs with chiffre set to the same side name,
                                    ' chiffred holds the neighbour's right-side number. It is
                                    ' saved in chiffre2d so later calls to chiffrage can overwrite
                                    ' chiffred without losing it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exactly (neighbour Left + 30, neighbour Top) is
                                    ' what lets the later side checks use exact equality instead
                                    ' of a tolerance. Disabling the piece marks it as placed for
                                    ' every later scan, including scans made by other pieces.
                                    triangle23_6.Top = ctrl.Top
                                    triangle23_6.Left = ctrl.Left + 30
                                    triangle23_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to its home position and
                                    ' abandons the whole drop. No flag is set, so the counter is
                                    ' not touched.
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
        ' With the position now fixed, this looks for a placed triangle directly to the right of
        ' this piece. Its left side ("g") then touches this piece's right side, whose number is
        ' chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here because this piece was snapped to
                                ' whole coordinates. A neighbour that is off by even one pixel is
                                ' ignored instead of rejected.
                                If triangle23_6.Left + 30 = ctrl2.Left And triangle23_6.Top = ctrl2.Top Then
                                    ' A left-side colour of 1 or 4 accepts the contact. The
                                    ' neighbour's left-side number is kept in chiffre3g and later
                                    ' paired with 3 (chiffre1d).
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so rejecting
                                        ' it here must also re-enable it. Otherwise it would stay
                                        ' marked as placed while sitting at its home position.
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
        ' This looks for a placed triangle exactly 53 pixels above at the same Left. Its bottom
        ' side ("b") then touches this piece's top side, whose number is chiffre1h = 8.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle23_6.Top - 53 = ctrl3.Top And triangle23_6.Left = ctrl3.Left Then
                                    ' A bottom-side colour of 3 or 4 is accepted. The value is
                                    ' kept in chiffre4b for the third row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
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
        ' The overlap check scans even suffixes 2, 4 and 6. It runs whether or not the piece
        ' snapped. If this piece sits at exactly the same Top and Left as another disabled
        ' even-suffixed piece, the drop is undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself, because triangle23_6 has
                            ' suffix 6 and is in the scanned list. Once disabled by the snap, it
                            ' would otherwise always match its own coordinates.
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
        ' The calculation form is only built when the right-of-neighbour snap succeeded. Each new
        ' release creates and shows a separate calculseul instance.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' The operation code picks the sign for all rows: 1 gives "+", 2 gives "-", 3 gives
            ' "x" and 4 gives ":". Row 1 always pairs the neighbour's right number chiffre2d with
            ' this piece's left number 7. Values are assigned to Text without an explicit
            ' conversion.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger number goes first. For example,
                ' chiffre2d = 9 shows "9 - 7", while chiffre2d = 5 shows "7 - 5". A tie falls to
                ' the Else branch, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. The order of the
                ' two factors in a multiplication is therefore picked at random, with equal odds.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right side also touched a neighbour. It pairs
            ' chiffre3g with 3, using the same ordering rules as row 1.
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
            ' Row 3 is filled only when a triangle sits above. It pairs chiffre4b with 8.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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
            ' A side with no contact has its operand and result boxes set to "/" and its result
            ' box disabled, so only rows that exist can be answered.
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
            ' The total box is disabled only when row 1 is the only row present.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every shown operand label gets the prefix nombrechiffre
            ' followed by " x". Labels for rows that are absent keep their text.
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
        ' The left-of-neighbour case is tried only if the first case did not snap. This keeps the
        ' piece from being placed twice in one release.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the piece's right side touches the neighbour's left side,
                                ' so the colour is read from the "g" side name.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This accepts a drop within 10 pixels of (neighbour Left - 30,
                                ' same Top), the slot directly to the left of the neighbour.
                                If triangle23_6.Top - ctrl.Top <= 10 And triangle23_6.Top - ctrl.Top >= -10 And (triangle23_6.Left - (ctrl.Left - 30) <= 10 And triangle23_6.Left - (ctrl.Left - 30) >= -10) Then '=30
                                    ' A left-side colour of 1 or 4 is accepted. The neighbour's
                                    ' number is kept in chiffre2g and later paired with 3, this
                                    ' piece's right-side number.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_6.Top = ctrl.Top
                                        triangle23_6.Left = ctrl.Left - 30
                                        triangle23_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case. It is not read in this
                                        ' handler.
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
            ' This checks for a second placed triangle exactly 30 pixels to this piece's left. Its
            ' right side ("d", colour 2 or 4) touches this piece's left side, numbered 7.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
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
            ' The check for a triangle 53 pixels above is the same as in the first case, so
            ' chiffre4b and row 3 are filled in the same way.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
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
            ' This is the same overlap rejection with even suffixes as in the first case, applied
            ' to the left-of-neighbour placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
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
            ' Row 1 here pairs chiffre2g with chiffre1d = 3. Row 2 pairs chiffre3d with 7, and row
            ' 3 pairs chiffre4b with 8.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first rule for subtraction: chiffre2g = 2 shows "3 - 2".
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
                ' Row 2 needs the left-side contact found above.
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
                ' Row 3 needs a triangle sitting exactly above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' This blanks and disables the absent rows, as in the first case.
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
        ' Placement below a triangle is tried only when neither side placement snapped.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The socle1 height limit also applies here. The neighbour above is
                            ' found by its bottom side ("b").
                            If ctrl.Enabled = False And triangle23_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The side name uses the "b" suffix, for example "coul12_3b".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The slot is 53 pixels below the neighbour at the same Left, with
                                ' 10 pixels of tolerance each way. For a neighbour at Top 200,
                                ' drops from Top 243 to 263 are accepted.
                                If triangle23_6.Top - ctrl.Top - 53 <= 10 And triangle23_6.Top - ctrl.Top - 53 >= -10 And (triangle23_6.Left - ctrl.Left <= 10 And triangle23_6.Left - ctrl.Left >= -10) Then '=53
                                    ' A bottom-side colour of 3 or 4 lets this piece's top side
                                    ' attach. The number is kept in chiffre2b and paired with 8.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 below and disables itself,
                                        ' so the later side checks can use exact equality.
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
            ' This checks for a triangle exactly 30 pixels to the left. Its right side ("d")
            ' touches this piece's left side, numbered 7. The result fills row 2 through
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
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
            ' This checks for a triangle exactly 30 pixels to the right. Its left side ("g",
            ' colour 1 or 4) touches this piece's right side, numbered 3. The result is kept in
            ' chiffre4g for row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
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
            ' This is the same overlap rejection with even suffixes for the below-neighbour
            ' placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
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
            ' Row 1 pairs chiffre2b with 8. Row 2 pairs chiffre3d with 7, and row 3 pairs
            ' chiffre4g with 3.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first: chiffre2b = 5 shows "8 - 5".
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 exists only if the left-side contact was accepted.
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
                ' In this case row 3 holds the right-side contact, not a top contact.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' This blanks and disables the absent rows for the below-neighbour placement.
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
                ' The prefix rule is the same as in the first case, for the rows present.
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
        ' If no placement snapped, the piece goes back to its home position. The early exits above
        ' have already done this for rejections.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_6.Top = triangle23_1.Top
            triangle23_6.Left = triangle23_1.Left
        End If
        ' The counter goes up once per successful release, whichever of the three cases snapped.
        ' It is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
