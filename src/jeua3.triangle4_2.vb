' Handles the release of the piece triangle4_2, which is dropped next to already-placed
' odd-numbered triangles in Panel1, and turns each touching edge into an arithmetic exercise. A
' left-button release tries three attachment modes in priority order: snapping 30 px right of a
' placed piece, 30 px left of one, or 53 px below one; a later mode runs only when every earlier
' one found no anchor. Each mode first snaps to its anchor, then looks for exact neighbours on the
' two other sides, and rejects the drop on any mismatched edge colour or on an even-numbered piece
' already at the same spot. Only then does it open one calculseul form filled from the matched
' edge numbers. State moves through class fields: couleur1 is set before couleur_triangle() and
' couleur is read after it, chiffre is set before chiffrage() and chiffreg, chiffred or chiffreb
' is read after it, and the trg, trd and trh flags record which edges matched.
Option Strict Off
Option Explicit On

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle4_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_2.MouseUpEvent

        ' Button 2 is the right button. It swaps this piece for triangle4_3 and returns, so the
        ' placement checks below do not run.
        If e.button = 2 Then
            triangle4_2.Visible = False
            triangle4_3.Visible = True
            triangle4_3.BringToFront()
            Exit Sub
        End If


        ' Only a left-button release clears _mouseDown, yet the placement logic below still runs
        ' for any button other than 2, which has already returned.
        If e.button = 1 Then _mouseDown = False
        ' There is one form variable per attachment mode; because the modes exclude each other, a
        ' single release creates at most one calculseul form.
        Dim calcul3 As calculseul
        Dim calcul2 As calculseul
        Dim calcul1 As calculseul
        ' All nine flags are cleared on every release so that a previous drop cannot make this one
        ' look attached; the digit names the mode, trg marks the anchor snap, and trd and trh mark
        ' the two extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge numbers of this piece, each paired with the touching edge of a
        ' neighbour: chiffre1g with the piece to its left, chiffre1d with the piece to its right,
        ' and chiffre1h with the piece above.
        chiffre1g = 8
        chiffre1d = 6
        chiffre1h = 1
        ' Mode 1 anchor search: the code builds every odd-suffixed name from triangle1_1 to
        ' triangle61_5 and looks each one up by scanning all of Panel1's controls, which makes 183
        ' full scans per release here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled (placed) pieces can act as anchors, and only while this
                        ' piece's Top is above socle1.Top minus one triangle height; a piece
                        ' dropped lower matches in no mode and ends up back on triangle4_1's
                        ' position.
                        If ctrl.Enabled = False And triangle4_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives couleur1 "coul12_3d"; the colour is looked up
                            ' for each placed candidate before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is 10 px each way: the piece counts as sitting right
                            ' of the candidate when its Left is within ctrl.Left + 30 ± 10 and its
                            ' Top within ctrl.Top ± 10. For example, a ctrl at Left 100, Top 200
                            ' accepts Left 120 to 140 and Top 190 to 210.
                            If triangle4_2.Top - ctrl.Top <= 10 And triangle4_2.Top - ctrl.Top >= -10 And triangle4_2.Left - (ctrl.Left + 30) <= 10 And triangle4_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d edge must carry colour 1 or 4; across this
                                ' handler colour 4 is accepted on every edge, while 1, 2 and 3
                                ' each fit only the d, g or b edge respectively.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping makes the later neighbour tests exact; any further
                                    ' candidate in this same scan is compared with the snapped
                                    ' position, and disabling the piece puts it in the state this
                                    ' handler treats as placed.
                                    triangle4_2.Top = ctrl.Top
                                    triangle4_2.Left = ctrl.Left + 30
                                    triangle4_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch moves the piece onto triangle4_1's
                                    ' position and ends the handler, so no form opens and the
                                    ' counter stays unchanged.
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The mode 1 neighbour checks run only after an anchor matched, and they use exact
        ' equality because the piece now sits at snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This check reads the candidate's g edge, since a piece exactly
                                ' 30 px to the right touches this piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a piece snapped at Left 130 needs its neighbour at
                                ' exactly Left 160 on the same Top.
                                If triangle4_2.Left + 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top Then
                                    ' The g edge accepts colour 2 or 4; the matched number goes to
                                    ' chiffre3g for the second exercise row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the anchor rejection, this branch also re-enables
                                        ' the piece, undoing the Enabled = False set when it
                                        ' snapped.
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        triangle4_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third check looks for a placed piece directly above, exactly 53 px higher on the
        ' same Left, and reads its b edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The same 53 px offset is what mode 3 snaps with, so stacked
                                ' pieces line up exactly; for example, a piece at Top 253 needs
                                ' the piece above at Top 200.
                                If triangle4_2.Top - 53 = ctrl3.Top And triangle4_2.Left = ctrl3.Left Then
                                    ' The b edge accepts colour 3 or 4; its number goes to
                                    ' chiffre4b and is later paired with chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        triangle4_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard covers even-numbered pieces (suffix 2, 4, 6): if a disabled one
        ' already sits at exactly this Top and Left, the drop is undone. It runs whether or not
        ' mode 1 matched, and before any form is created.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from rejecting itself, because
                            ' triangle4_2 is even-numbered and, once snapped, is disabled at these
                            ' same coordinates.
                            If triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2" Then
                                triangle4_2.Enabled = True
                                triangle4_2.Top = triangle4_1.Top
                                triangle4_2.Left = triangle4_1.Left
                                triangle4_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only after every rejection path above has had its chance to exit, so a
        ' shown calculseul always belongs to an accepted placement.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()

            ' operation picks the sign written to signe1: 1 gives "+", 2 gives "-", 3 gives "x"
            ' and 4 gives ":". Numbers go straight into Text properties, which Option Strict Off
            ' converts implicitly, and any other operation value writes nothing to row 1.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is never negative;
                ' for example, chiffre2d 3 against chiffre1g 8 shows 8 - 3. Equal numbers take the
                ' Else branch, which yields the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and because Rnd returns values in [0, 1), Int(2
                ' * Rnd() + 1) is 1 or 2; the order of the two factors is therefore a coin toss.
                Randomize()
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
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g number with chiffre1d (6) and is filled only
            ' when that neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The same larger-first rule applies: chiffre3g 9 shows 9 - 6, while chiffre3g
                    ' 2 shows 6 - 2.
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

            ' Row 3 pairs the upper neighbour's b number with chiffre1h (1), so with subtraction
            ' or division any value above 1 goes first.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour are filled with "/" and their answer box is disabled, so
            ' only rows backed by a real neighbour can be answered.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            ' The same placeholder applies to row 3 when no piece was found above.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' With neither neighbour, the total box is disabled as well, which leaves row 1 as the
            ' only exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x" as
            ' a prefix; m1 and m2 always get it, and m3 to m6 get it only for rows that are
            ' filled.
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

        ' Mode 2 runs only when mode 1 found no anchor; it looks for a placed piece that this one
        ' sits 30 px to the left of.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the candidate's g edge is read, because that is its side
                                ' facing this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window mirrors mode 1 with the offset reversed: Left must
                                ' fall within ctrl.Left - 30 ± 10, so a ctrl at Left 100 accepts
                                ' 60 to 80.
                                If triangle4_2.Top - ctrl.Top <= 10 And triangle4_2.Top - ctrl.Top >= -10 And triangle4_2.Left - (ctrl.Left - 30) <= 10 And triangle4_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_2.Top = ctrl.Top
                                        triangle4_2.Left = ctrl.Left - 30
                                        triangle4_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode, after a successful
                                        ' snap, and this handler never reads it.
                                        gauche = 1
                                    Else
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece snapped, the opposite side is checked next: a placed piece exactly 30
            ' px to the left, whose d edge must carry colour 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, a piece snapped at Left 70 needs its neighbour
                                    ' at exactly Left 40 on the same Top.
                                    If triangle4_2.Left - 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check above works the same way as in mode 1: exactly Top - 53 on the same Left,
            ' b edge, colour 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle4_2.Top - 53 = ctrl3.Top And triangle4_2.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard as after mode 1; it runs even when mode 2 found no
            ' anchor, so an overlapping drop exits before mode 3 is tried.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2" Then
                                    triangle4_2.Enabled = True
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    triangle4_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In mode 2, row 1 pairs the anchor's g number with chiffre1d, row 2 pairs the left
            ' neighbour's d number with chiffre1g, and row 3 pairs the upper piece's b number with
            ' chiffre1h.
            If trg2 = 1 Then

                calcul2 = New calculseul
                calcul2.Show()

                ' The operation mapping and larger-first ordering match mode 1, with chiffre2g
                ' taking the place of chiffre2d.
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

                ' Row 2 is written only when the left neighbour matched; otherwise the "/" block
                ' below fills it.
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

                ' Row 3 uses chiffre4b, the same field mode 1 uses for the piece above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Placeholders work as in mode 1: missing rows show "/" and cannot be answered.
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

                ' The multiplier prefixes follow the same row rules as in mode 1.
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

        ' Mode 3 is the last resort, tried only when neither side anchor matched; it hangs the
        ' piece beneath a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Here the piece must lie 53 px lower than the candidate, within
                                ' 10 px: Top - ctrl.Top - 53 must be in -10 to 10 and Left within
                                ' 10 of ctrl.Left, so a ctrl at Top 200 accepts Top 243 to 263.
                                If triangle4_2.Top - ctrl.Top - 53 <= 10 And triangle4_2.Top - ctrl.Top - 53 >= -10 And triangle4_2.Left - ctrl.Left <= 10 And triangle4_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping puts the piece exactly 53 px below, the same
                                        ' exact offset that the above checks in modes 1 and 2
                                        ' expect.
                                        triangle4_2.Top = ctrl.Top + 53
                                        triangle4_2.Left = ctrl.Left
                                        triangle4_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap, the left side is checked: exactly Left - 30, d edge, colour 1 or 4,
            ' with the number stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_2.Left - 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right side comes next: exactly Left + 30, g edge, colour 2 or 4, with the number
            ' stored in chiffre4g; in this mode trh3 marks the right neighbour, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_2.Left + 30 = ctrl3.Left And triangle4_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the last overlap guard and the last chance to exit before the form opens or
            ' the counter changes.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2" Then
                                    triangle4_2.Enabled = True
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    triangle4_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 3 rows pair the anchor's b number with chiffre1h, the left neighbour's d number
            ' with chiffre1g, and the right neighbour's g number with chiffre1d.
            If trg3 = 1 Then

                calcul3 = New calculseul
                calcul3.Show()

                ' The operation mapping is the same as in the other modes; with subtraction,
                ' chiffre2b 5 against chiffre1h 1 shows 5 - 1.
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' Row 2 reuses chiffre3d, the same field mode 2 uses for a left neighbour.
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

                ' Row 3 is the only place in this handler where chiffre4g is read.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' These are the same "/" placeholders as in the other modes.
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

                ' The same multiplier prefix rule applies here.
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

        ' With no anchor in any mode, the piece goes back onto triangle4_1's position; Enabled was
        ' never changed on this path, so the piece can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_2.Top = triangle4_1.Top
            triangle4_2.Left = triangle4_1.Left
        End If

        ' One successful anchor counts as one placed piece, whichever mode matched, and compteur
        ' shows the running total through an implicit conversion to text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
