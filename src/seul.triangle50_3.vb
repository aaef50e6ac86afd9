' Handles the release of a dragged triangle piece on the seul form. The piece either docks against
' an already placed piece or returns to where triangle50_2 sits. On release, it tries three
' docking positions in turn: right of a placed piece, left of one, then above one. After docking,
' it looks for neighbours that share its other sides. For each docking it opens a calculseul form
' with one arithmetic row per touching side. Form-level fields carry state between steps: couleur1
' must be set before couleur_triangle is called, and couleur is read after it; chiffre must be set
' before chiffrage is called, and chiffred, chiffreg or chiffreh are read after it.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle50_3. Button values follow the ActiveX convention
    ''' of 1 for left and 2 for right. Each docking attempt overwrites the same form-level flags and
    ''' number fields, so the steps below depend on running in order within one call.
    ''' </summary>
    Private Sub triangle50_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_3.MouseUpEvent
        ' A right-button release only swaps this piece for triangle50_4 and brings that one to the
        ' top of Panel1's drawing order. No docking, counting or form opening happens in that
        ' case.
        If e.button = 2 Then
            triangle50_3.Visible = False
            triangle50_4.Visible = True
            triangle50_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release ends the drag. Any other button leaves _mouseDown as it was but
        ' still goes through the docking checks below.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags are form-level and keep their values from the last release. They are
        ' cleared here so that a docking or neighbour match from an earlier drop cannot open a
        ' form or fill a row now. The g flags mean the piece docked, the d flags mean a side
        ' neighbour was found, and the h flags mean a neighbour was found below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side values: 5 on its left side, 2 on its right side and 6 on
        ' its bottom. Each one is paired with the value of whichever placed piece touches that
        ' side.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 6


        'On verifie que le bon triangle de fin soit place
        'On active une variable si le bon triangle est OK
        For a = 1 To 61
            ' Anchors are only even-suffixed pieces, triangle1_2 through triangle61_6, so that is
            ' 61 times 3, or 183 names. Each name is matched by scanning every control in Panel1.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed. Only pieces lying higher than one
                        ' triangle height above socle1 can serve as the first anchor.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' example, "triangle12_4" gives "12_4" and then "coul12_4d". The
                            ' length of 12 is longer than any remainder, so Mid simply returns the
                            ' rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour code for the anchor's right side is looked up by name
                            ' through couleur1, and the result is read from couleur on the next
                            ' lines.
                            couleur_triangle()
                            ' This piece is snapped only if it lies within 10 pixels in both
                            ' directions of the spot 30 pixels right of the anchor. For example,
                            ' with the anchor at Left 200 and Top 100, a drop at Left 236 and Top
                            ' 95 gives offsets of 6 and -5, so it docks. A drop at Left 245 gives
                            ' 15, so it does not dock.
                            If triangle50_3.Top - ctrl.Top <= 10 And triangle50_3.Top - ctrl.Top >= -10 And triangle50_3.Left - (ctrl.Left + 30) <= 10 And triangle50_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' An anchor's right side accepts only colour codes 1 or 4. Any
                                ' other code rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the name stored in chiffre into a number,
                                    ' which is read back from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to the exact spot. The neighbour checks
                                    ' below compare positions with "=", so they only match after
                                    ' this exact placement.
                                    triangle50_3.Top = ctrl.Top
                                    triangle50_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test every scan in this handler applies to other pieces. The
                                    ' loop is not exited, so a later matching anchor can still
                                    ' overwrite the position and chiffre2d.
                                    triangle50_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle50_2's
                                    ' position. Enabled is not touched because the piece was never
                                    ' disabled here. Exit Sub skips the counter at the end.
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once the piece has docked on the left, this looks for a placed piece touching its right
        ' side. That neighbour sits exactly 30 pixels to the right on the same row.
        If trg1 = 1 Then
            'On active une variable si le bon triangle est OK
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because every placed piece was snapped. For
                                ' example, with this piece at Left 230 and Top 100, the neighbour
                                ' must be at Left 260 and Top 100.
                                If triangle50_3.Left + 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                    ' A neighbour's left side accepts any colour code from 1 to 4.
                                    ' Any other code undoes the whole placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This undoes the docking done above. The piece moves back
                                        ' to triangle50_2's position and is re-enabled so that it
                                        ' can be dragged again. The placement and neighbour flags
                                        ' already set stay set, but Exit Sub means no form is
                                        ' opened.
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        triangle50_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'On verifie que le bon triangle du dessous soit place
        'On active une variable si le bon triangle est OK
        If trg1 = 1 Then
            ' This looks for a placed piece directly below, at the same Left and exactly 53 pixels
            ' lower, whose top side touches this piece's bottom.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle50_3.Top + 53 = ctrl3.Top And triangle50_3.Left = ctrl3.Left Then
                                    ' A top side only accepts colour codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        triangle50_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This check for overlapping placed pieces runs whether or not docking succeeded. It
        ' covers odd-suffixed pieces, triangle1_1 through triangle61_5, and skips this piece by
        ' name. An exact position match means the spot is already taken.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then

                                ' The piece is re-enabled before and after the move so that it
                                ' stays draggable. The form and counter steps below are skipped.
                                triangle50_3.Enabled = True
                                triangle50_3.Top = triangle50_2.Top
                                triangle50_3.Left = triangle50_2.Left
                                triangle50_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'Lorsque que tous les triangles sont au bon endroit un nouvel ecran s'ouvre avec l'affichage
        'de l'operation ainsi que les curseurs
        If trg1 = 1 Then
            ' Each successful docking opens a new calculseul window. Row 1 pairs the anchor's
            ' right value chiffre2d with this piece's left value chiffre1g.
            Dim x1 As New calculseul
            x1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign for every row: 1 shows "+", 2 shows "-", 3 shows "x" and 4
            ' shows ":".
            If operation = 1 Then
                x1.chiffre1.Text = chiffre2d
                x1.chiffre2.Text = chiffre1g
                x1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger value goes first. For example, with
                ' chiffre2d at 3 and chiffre1g at 5, the row shows 5 - 3 rather than 3 - 5.
                If chiffre2d > chiffre1g Then
                    x1.chiffre1.Text = chiffre2d
                    x1.chiffre2.Text = chiffre1g
                Else
                    x1.chiffre1.Text = chiffre1g
                    x1.chiffre2.Text = chiffre2d
                End If
                x1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so mul is 1 or 2. For
                ' example, Rnd of 0.7 gives 2.4, which rounds down to 2 and puts this piece's
                ' value first. Randomize reseeds the generator before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    x1.chiffre1.Text = chiffre2d
                    x1.chiffre2.Text = chiffre1g
                Else
                    x1.chiffre1.Text = chiffre1g
                    x1.chiffre2.Text = chiffre2d
                End If
                x1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    x1.chiffre1.Text = chiffre2d
                    x1.chiffre2.Text = chiffre1g
                Else
                    x1.chiffre1.Text = chiffre1g
                    x1.chiffre2.Text = chiffre2d
                End If
                x1.signe1.Text = ":"
            End If
            ' Row 2 appears only when a right neighbour was found. It pairs that neighbour's left
            ' value chiffre3g with this piece's right value chiffre1d, using the same ordering
            ' rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    x1.chiffre3.Text = chiffre3g
                    x1.chiffre4.Text = chiffre1d
                    x1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        x1.chiffre3.Text = chiffre3g
                        x1.chiffre4.Text = chiffre1d
                    Else
                        x1.chiffre3.Text = chiffre1d
                        x1.chiffre4.Text = chiffre3g
                    End If
                    x1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        x1.chiffre3.Text = chiffre3g
                        x1.chiffre4.Text = chiffre1d
                    Else
                        x1.chiffre3.Text = chiffre1d
                        x1.chiffre4.Text = chiffre3g
                    End If
                    x1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        x1.chiffre3.Text = chiffre3g
                        x1.chiffre4.Text = chiffre1d
                    Else
                        x1.chiffre3.Text = chiffre1d
                        x1.chiffre4.Text = chiffre3g
                    End If
                    x1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the value of the piece below, chiffre4h, with this piece's bottom value
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    x1.chiffre5.Text = chiffre4h
                    x1.chiffre6.Text = chiffre1b
                    x1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        x1.chiffre5.Text = chiffre4h
                        x1.chiffre6.Text = chiffre1b
                    Else
                        x1.chiffre5.Text = chiffre1b
                        x1.chiffre6.Text = chiffre4h
                    End If
                    x1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        x1.chiffre5.Text = chiffre4h
                        x1.chiffre6.Text = chiffre1b
                    Else
                        x1.chiffre5.Text = chiffre1b
                        x1.chiffre6.Text = chiffre4h
                    End If
                    x1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        x1.chiffre5.Text = chiffre4h
                        x1.chiffre6.Text = chiffre1b
                    Else
                        x1.chiffre5.Text = chiffre1b
                        x1.chiffre6.Text = chiffre4h
                    End If
                    x1.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour is filled with "/" and its result box is disabled,
            ' so only real pairings can be answered.
            If trd1 = 0 Then
                x1.chiffre3.Text = "/"
                x1.chiffre4.Text = "/"
                x1.resultat2.Text = "/"
                x1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                x1.chiffre5.Text = "/"
                x1.chiffre6.Text = "/"
                x1.resultat3.Text = "/"
                x1.resultat3.Enabled = False
            End If
            ' When neither extra row exists, the total box is also blanked and disabled, leaving
            ' only row 1 to answer.
            If trd1 = 0 And trh1 = 0 Then
                x1.total.Text = "/"
                x1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets the multiplier text, for example
            ' "3 x" when nombrechiffre is 3. Labels for missing rows are left unchanged.
            If chiffremultiple = 1 Then
                x1.m1.Text = nombrechiffre & " x"
                x1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    x1.m3.Text = nombrechiffre & " x"
                    x1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    x1.m5.Text = nombrechiffre & " x"
                    x1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second attempt runs only if docking on the right of a piece failed. It tries putting
        ' this piece 30 pixels to the left of an anchor, so that its right side touches the
        ' anchor's left side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is the same as before, but the target is the
                                ' anchor's Left minus 30. For example, an anchor at Left 200 gives
                                ' a target of 170, so a drop anywhere from 160 to 180 docks.
                                If triangle50_3.Top - ctrl.Top <= 10 And triangle50_3.Top - ctrl.Top >= -10 And triangle50_3.Left - (ctrl.Left - 30) <= 10 And triangle50_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' An anchor's left side accepts any code from 1 to 4. This
                                    ' time the number comes from chiffreg and is kept in
                                    ' chiffre2g.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_3.Top = ctrl.Top
                                        triangle50_3.Left = ctrl.Left - 30
                                        triangle50_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a placed neighbour exactly 30 pixels to the left. Its right side,
            ' with codes 1 or 4, touches this piece's left side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, with this piece at Left 170, the neighbour must
                                    ' be at Left 140 on the same Top.
                                    If triangle50_3.Left - 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece below is checked the same way as in the first attempt. A match sets
            ' chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle50_3.Top + 53 = ctrl3.Top And triangle50_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check is the same as in the first attempt. It still runs when trg2 is
            ' 0, in which case the piece has not moved and usually matches nothing.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then
                                    triangle50_3.Enabled = True
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    triangle50_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's left value chiffre2g with this piece's right value
            ' chiffre1d.
            If trg2 = 1 Then
                Dim x2 As New calculseul
                x2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The sign and ordering rules are the same as for x1: larger first for "-" and
                ' ":", and random order for "x".
                If operation = 1 Then
                    x2.chiffre1.Text = chiffre2g
                    x2.chiffre2.Text = chiffre1d
                    x2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        x2.chiffre1.Text = chiffre2g
                        x2.chiffre2.Text = chiffre1d
                    Else
                        x2.chiffre1.Text = chiffre1d
                        x2.chiffre2.Text = chiffre2g
                    End If
                    x2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        x2.chiffre1.Text = chiffre2g
                        x2.chiffre2.Text = chiffre1d
                    Else
                        x2.chiffre1.Text = chiffre1d
                        x2.chiffre2.Text = chiffre2g
                    End If
                    x2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        x2.chiffre1.Text = chiffre2g
                        x2.chiffre2.Text = chiffre1d
                    Else
                        x2.chiffre1.Text = chiffre1d
                        x2.chiffre2.Text = chiffre2g
                    End If
                    x2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's right value chiffre3d with this piece's left
                ' value chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        x2.chiffre3.Text = chiffre3d
                        x2.chiffre4.Text = chiffre1g
                        x2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            x2.chiffre3.Text = chiffre3d
                            x2.chiffre4.Text = chiffre1g
                        Else
                            x2.chiffre3.Text = chiffre1g
                            x2.chiffre4.Text = chiffre3d
                        End If
                        x2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            x2.chiffre3.Text = chiffre3d
                            x2.chiffre4.Text = chiffre1g
                        Else
                            x2.chiffre3.Text = chiffre1g
                            x2.chiffre4.Text = chiffre3d
                        End If
                        x2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            x2.chiffre3.Text = chiffre3d
                            x2.chiffre4.Text = chiffre1g
                        Else
                            x2.chiffre3.Text = chiffre1g
                            x2.chiffre4.Text = chiffre3d
                        End If
                        x2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 again pairs chiffre4h from the piece below with this piece's bottom value
                ' chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        x2.chiffre5.Text = chiffre4h
                        x2.chiffre6.Text = chiffre1b
                        x2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            x2.chiffre5.Text = chiffre4h
                            x2.chiffre6.Text = chiffre1b
                        Else
                            x2.chiffre5.Text = chiffre1b
                            x2.chiffre6.Text = chiffre4h
                        End If
                        x2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            x2.chiffre5.Text = chiffre4h
                            x2.chiffre6.Text = chiffre1b
                        Else
                            x2.chiffre5.Text = chiffre1b
                            x2.chiffre6.Text = chiffre4h
                        End If
                        x2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            x2.chiffre5.Text = chiffre4h
                            x2.chiffre6.Text = chiffre1b
                        Else
                            x2.chiffre5.Text = chiffre1b
                            x2.chiffre6.Text = chiffre4h
                        End If
                        x2.signe3.Text = ":"
                    End If
                End If

                ' Rows with no neighbour are blanked and disabled, exactly as for x1.
                If trd2 = 0 Then
                    x2.chiffre3.Text = "/"
                    x2.chiffre4.Text = "/"
                    x2.resultat2.Text = "/"
                    x2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    x2.chiffre5.Text = "/"
                    x2.chiffre6.Text = "/"
                    x2.resultat3.Text = "/"
                    x2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    x2.total.Text = "/"
                    x2.total.Enabled = False
                End If
                ' The multiplier text is added to rows 2 and 3 only when they were filled.
                If chiffremultiple = 1 Then
                    x2.m1.Text = nombrechiffre & " x"
                    x2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        x2.m3.Text = nombrechiffre & " x"
                        x2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        x2.m5.Text = nombrechiffre & " x"
                        x2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third attempt runs only if both side dockings failed. It tries placing this piece 53
        ' pixels above an anchor, so that this piece's bottom touches the anchor's top side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is the same as this.Top lying within 10 pixels of
                                ' ctrl.Top - 53. For example, an anchor at Top 300 accepts drops
                                ' from Top 237 to 257, with Left within 10 pixels of the anchor.
                                If triangle50_3.Top - ctrl.Top + 53 <= 10 And triangle50_3.Top - ctrl.Top + 53 >= -10 And triangle50_3.Left - ctrl.Left <= 10 And triangle50_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is snapped exactly one row height, 53 pixels,
                                        ' above the anchor at the same Left.
                                        triangle50_3.Top = ctrl.Top - 53
                                        triangle50_3.Left = ctrl.Left
                                        triangle50_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_3.Top = triangle50_2.Top
                                        triangle50_3.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a left neighbour 30 pixels away with right-side codes 1 or 4, as in
            ' the second attempt. A match sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle50_3.Left - 30 = ctrl2.Left And triangle50_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a right neighbour 30 pixels away with left-side codes from 1 to 4. A
            ' match stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle50_3.Left + 30 = ctrl3.Left And triangle50_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle50_3.Top = triangle50_2.Top
                                            triangle50_3.Left = triangle50_2.Left
                                            triangle50_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is the same as for the other attempts. If another odd piece sits
            ' exactly here, this piece returns to triangle50_2's position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_3.Top = ctrl4.Top And triangle50_3.Left = ctrl4.Left And ctrl4.Name <> "triangle50_3" Then
                                    triangle50_3.Enabled = True
                                    triangle50_3.Top = triangle50_2.Top
                                    triangle50_3.Left = triangle50_2.Left
                                    triangle50_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's top value chiffre2h with this piece's bottom value
            ' chiffre1b.
            If trg3 = 1 Then
                Dim x3 As New calculseul
                x3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    x3.chiffre1.Text = chiffre2h
                    x3.chiffre2.Text = chiffre1b
                    x3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        x3.chiffre1.Text = chiffre2h
                        x3.chiffre2.Text = chiffre1b
                    Else
                        x3.chiffre1.Text = chiffre1b
                        x3.chiffre2.Text = chiffre2h
                    End If
                    x3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        x3.chiffre1.Text = chiffre2h
                        x3.chiffre2.Text = chiffre1b
                    Else
                        x3.chiffre1.Text = chiffre1b
                        x3.chiffre2.Text = chiffre2h
                    End If
                    x3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        x3.chiffre1.Text = chiffre2h
                        x3.chiffre2.Text = chiffre1b
                    Else
                        x3.chiffre1.Text = chiffre1b
                        x3.chiffre2.Text = chiffre2h
                    End If
                    x3.signe1.Text = ":"
                End If
                ' Row 2 is filled from chiffre3d and this piece's left value chiffre1g whenever
                ' trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        x3.chiffre3.Text = chiffre3d
                        x3.chiffre4.Text = chiffre1g
                        x3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            x3.chiffre3.Text = chiffre3d
                            x3.chiffre4.Text = chiffre1g
                        Else
                            x3.chiffre3.Text = chiffre1g
                            x3.chiffre4.Text = chiffre3d
                        End If
                        x3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            x3.chiffre3.Text = chiffre3d
                            x3.chiffre4.Text = chiffre1g
                        Else
                            x3.chiffre3.Text = chiffre1g
                            x3.chiffre4.Text = chiffre3d
                        End If
                        x3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            x3.chiffre3.Text = chiffre3d
                            x3.chiffre4.Text = chiffre1g
                        Else
                            x3.chiffre3.Text = chiffre1g
                            x3.chiffre4.Text = chiffre3d
                        End If
                        x3.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        x3.chiffre5.Text = chiffre4h
                        x3.chiffre6.Text = chiffre1b
                        x3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            x3.chiffre5.Text = chiffre4h
                            x3.chiffre6.Text = chiffre1b
                        Else
                            x3.chiffre5.Text = chiffre1b
                            x3.chiffre6.Text = chiffre4h
                        End If
                        x3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            x3.chiffre5.Text = chiffre4h
                            x3.chiffre6.Text = chiffre1b
                        Else
                            x3.chiffre5.Text = chiffre1b
                            x3.chiffre6.Text = chiffre4h
                        End If
                        x3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            x3.chiffre5.Text = chiffre4h
                            x3.chiffre6.Text = chiffre1b
                        Else
                            x3.chiffre5.Text = chiffre1b
                            x3.chiffre6.Text = chiffre4h
                        End If
                        x3.signe3.Text = ":"
                    End If
                End If
                ' Rows with no neighbour are blanked and disabled, as for the other forms.
                If trd3 = 0 Then
                    x3.chiffre3.Text = "/"
                    x3.chiffre4.Text = "/"
                    x3.resultat2.Text = "/"
                    x3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    x3.chiffre5.Text = "/"
                    x3.chiffre6.Text = "/"
                    x3.resultat3.Text = "/"
                    x3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    x3.total.Text = "/"
                    x3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    x3.m1.Text = nombrechiffre & " x"
                    x3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        x3.m3.Text = nombrechiffre & " x"
                        x3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        x3.m5.Text = nombrechiffre & " x"
                        x3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any successful docking adds one to the count of placed pieces and shows it in compteur.
        ' Exits taken earlier skip this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If none of the three attempts docked, the piece returns to triangle50_2's position. It
        ' is left enabled, since it was never disabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_3.Top = triangle50_2.Top
            triangle50_3.Left = triangle50_2.Left
        End If
    End Sub


End Class
