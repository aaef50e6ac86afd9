' Handles the drop of one puzzle piece on the form's Panel1. On release it tries up to three
' placements in a fixed order: to the right of a placed piece, then to its left, then on top of
' it. Each placement snaps within a 10-pixel window and accepts the neighbour only when its edge
' code is allowed. Edge codes and edge numbers come through shared form fields: a key goes into
' couleur1 or chiffre, couleur_triangle() or chiffrage() is called, and couleur or
' chiffreg/chiffred/chiffreh is read back. Placed pieces are recognised by being disabled and are
' found by building names "triangle{n}_{k}" and matching them against Panel1.Controls. Each
' placement mode has its own trg/trd/trh flag set, and these flags drive which rows of the
' exercise sheet are filled and which are slashed.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drop handler for triangle15_3. It snaps the piece beside a placed piece whose touching edge
    ''' fits. On an overlap or a mismatch it sends the piece back to the position of triangle15_2.
    ''' When the piece fits, it opens a calculseul sheet with one row per touching edge and counts
    ''' the piece. The checks do not run after a right-button mouse-up.
    ''' </summary>
    Private Sub triangle15_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_3.MouseUpEvent
        ' Right-button release swaps this piece for triangle15_4: it hides itself, shows the other
        ' control and brings it to the front so it is drawn over the neighbouring pieces; nothing
        ' is moved or counted on this path.
        If e.button = 2 Then
            triangle15_3.Visible = False
            triangle15_4.Visible = True
            triangle15_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the shared _mouseDown flag; a release of any button other
        ' than left or right still runs all the placement checks below but leaves the flag as it
        ' was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are form fields, not locals, so they still hold the previous drop's
        ' values. They are cleared here so each mode starts unmatched: trgN marks the snap in mode
        ' N, trdN a side neighbour and trhN a piece underneath.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece: 4 on the left edge, 4 on the right and 5 on the
        ' bottom. Each one is later paired on the sheet with the number read from the neighbour
        ' edge that touches it.
        chiffre1g = 4
        chiffre1d = 4
        chiffre1b = 5
        ' Scans names triangle1_2 through triangle61_6 with even suffixes only. Each name is
        ' compared with every control of Panel1, so a name absent from the panel simply yields no
        ' match; the cost is 183 names times the panel's control count.
        For a = 1 To 61 Step +1
            For b = 2 To 6 Step +2
                ' triangle is a shared form field reused as scratch for the name being searched,
                ' and is overwritten on every pass.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only when it is disabled, which this handler uses to
                        ' mark a piece already snapped, and when its Top lies above socle1.Top
                        ' minus one piece height, so pieces still resting near the base are
                        ' ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle15_2 gives the key "coul15_2d" for its right
                            ' edge. couleur_triangle() is called with that key set, and couleur is
                            ' tested right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 pixels on each axis around the spot 30 pixels
                            ' right of the neighbour. Example: neighbour at Left 100, Top 200 and
                            ' a drop at Left 137, Top 195: 137-130 = 7 and 195-200 = -5 are both
                            ' in range, so the piece moves to Left 130, Top 200.
                            If triangle15_3.Top - ctrl.Top <= 10 And triangle15_3.Top - ctrl.Top >= -10 And triangle15_3.Left - (ctrl.Left + 30) <= 10 And triangle15_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 are accepted for the neighbour's right edge.
                                ' Any other code sends the piece back to triangle15_2's position
                                ' and ends the handler; Enabled is not changed on this exit.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage() is called with chiffre set to the same key, and
                                    ' its right-edge result in chiffred is copied into chiffre2d
                                    ' for the first row of the sheet.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the neighbour's Top exactly and adds exactly
                                    ' 30 to its Left, so the next scans can use exact equality
                                    ' instead of a tolerance.
                                    triangle15_3.Top = ctrl.Top
                                    triangle15_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. It also makes this
                                    ' piece pass the disabled test of later scans, which is why
                                    ' the later failure branches set Enabled back to True.
                                    triangle15_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    Exit Sub
                                End If

                            End If


                        End If

                    End If
                Next ctrl

            Next b
        Next
        ' Once snapped, looks for a placed piece exactly 30 pixels to the right at the same Top.
        ' Unlike the first scan, there is no height test against socle1 here.
        If trg1 = 1 Then
            For c = 1 To 61 Step +1
                For d = 2 To 6 Step +2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle15_3.Left + 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then
                                    ' The right-hand neighbour's left edge must give code 1 or 4.
                                    ' A mismatch undoes the snap: the piece goes back to
                                    ' triangle15_2's position and is enabled again so it can be
                                    ' dragged.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with this piece's own right
                                        ' value chiffre1d in the second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        triangle15_3.Enabled = True
                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If
                    Next ctrl2
                Next d
            Next

        End If
        ' Same pattern for a placed piece directly below: Top exactly 53 more and the same Left.
        ' Its "h" key must give code 3 or 4, and its number goes into chiffre4h for the third row,
        ' against this piece's bottom value chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step +1
                For g = 2 To 6 Step +2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle15_3.Top + 53 = ctrl3.Top And triangle15_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        triangle15_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next ctrl3
                Next g
            Next
        End If
        ' Overlap test against odd-suffix pieces sitting at exactly this Top and Left; it runs
        ' whether or not a snap happened. The name test is needed because triangle15_3 has an odd
        ' suffix itself and, once disabled, would otherwise collide with itself. On a hit the
        ' piece is re-enabled and sent back before any sheet opens or the counter changes.
        For h = 1 To 61 Step +1
            For i = 1 To 5 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                triangle15_3.Enabled = True
                                triangle15_3.Top = triangle15_2.Top
                                triangle15_3.Left = triangle15_2.Left
                                triangle15_3.Enabled = True
                                Exit Sub
                            End If


                        End If

                    End If
                Next ctrl4
            Next
        Next
        If trg1 = 1 Then
            ' One calculseul form is created and shown per accepted drop. Timer2 is started and
            ' valide gets "1"; what these two drive lies outside this handler.
            Dim t = New calculseul 'Pour que le tableau apparaisse 
            t.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the neighbour's number with this piece's touching edge and picks the
            ' operator from operation. Value 1 adds with the neighbour first, 2 and 4 put the
            ' greater operand by > first, and 3 randomises the order. Example for 2: chiffre2d = 3
            ' and chiffre1g = 4 give 4 - 3. Any other value leaves the row's numbers and sign
            ' untouched.
            If operation = 1 Then
                t.chiffre1.Text = chiffre2d
                t.chiffre2.Text = chiffre1g
                t.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0,1), so
                ' 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2. For example, Rnd 0.7 gives 2.4,
                ' then 2, which puts this piece's value first.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    t.chiffre1.Text = chiffre2d
                    t.chiffre2.Text = chiffre1g
                Else
                    t.chiffre1.Text = chiffre1g
                    t.chiffre2.Text = chiffre2d
                End If
                t.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour matched, using the same operator
            ' rules as row 1, with chiffre3g against this piece's right value chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    t.chiffre3.Text = chiffre3g
                    t.chiffre4.Text = chiffre1d
                    t.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        t.chiffre3.Text = chiffre3g
                        t.chiffre4.Text = chiffre1d
                    Else
                        t.chiffre3.Text = chiffre1d
                        t.chiffre4.Text = chiffre3g
                    End If
                    t.signe2.Text = ":"
                End If
            End If
            ' Row 3 likewise is filled only when a piece below matched, with chiffre4h against the
            ' bottom value chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    t.chiffre5.Text = chiffre4h
                    t.chiffre6.Text = chiffre1b
                    t.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        t.chiffre5.Text = chiffre4h
                        t.chiffre6.Text = chiffre1b
                    Else
                        t.chiffre5.Text = chiffre1b
                        t.chiffre6.Text = chiffre4h
                    End If
                    t.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        t.chiffre5.Text = chiffre4h
                        t.chiffre6.Text = chiffre1b
                    Else
                        t.chiffre5.Text = chiffre1b
                        t.chiffre6.Text = chiffre4h
                    End If
                    t.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        t.chiffre5.Text = chiffre4h
                        t.chiffre6.Text = chiffre1b
                    Else
                        t.chiffre5.Text = chiffre1b
                        t.chiffre6.Text = chiffre4h
                    End If
                    t.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its result, and the result
            ' box is disabled so it cannot be typed in. When both extra rows are missing, the
            ' total box is slashed and disabled too, leaving row 1 as the only answer.
            If trd1 = 0 Then
                t.chiffre3.Text = "/"
                t.chiffre4.Text = "/"
                t.resultat2.Text = "/"
                t.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                t.chiffre5.Text = "/"
                t.chiffre6.Text = "/"
                t.resultat3.Text = "/"
                t.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                t.total.Text = "/"
                t.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of row 1 and of each filled extra row get
            ' nombrechiffre followed by " x"; the labels of slashed rows keep their text.
            If chiffremultiple = 1 Then 'Ajout d'un petit point dans le tableau si c'est le signe x ou :
                t.m1.Text = nombrechiffre & " x"
                t.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    t.m3.Text = nombrechiffre & " x"
                    t.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    t.m5.Text = nombrechiffre & " x"
                    t.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If
        ' Mode 2 runs only when the piece did not snap to the right of anything. It targets the
        ' spot 30 pixels left of a placed piece with the same ±10 window and needs the neighbour's
        ' left edge ("g" key) to give code 1 or 4. Example: neighbour at Left 100 and a drop at
        ' Left 75 give 75-70 = 5, so the piece moves to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61 Step +1
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle15_3.Top - ctrl.Top <= 10 And triangle15_3.Top - ctrl.Top >= -10 And triangle15_3.Left - (ctrl.Left - 30) <= 10 And triangle15_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_3.Top = ctrl.Top
                                        triangle15_3.Left = ctrl.Left - 30
                                        triangle15_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch, and this handler
                                        ' never reads it.
                                        gauche = 1
                                    Else
                                        ' As in mode 1, a rejected code here ends the handler
                                        ' without changing Enabled.
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next ctrl
                Next b
            Next
            ' With the piece snapped left of its neighbour, a second side neighbour is sought
            ' exactly 30 pixels further left. Its right edge ("d" key) must give 2 or 4, and
            ' chiffre3d then pairs with this piece's left value chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61 Step +1
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_3.Left - 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next ctrl2
                    Next d
                Next
            End If
            ' Piece below, as in mode 1: 53 pixels down with the same Left, code 3 or 4, feeding
            ' chiffre4h and setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step +1
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle15_3.Top + 53 = ctrl3.Top And triangle15_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next ctrl3
                    Next g
                Next
            End If
            ' Same overlap test as before, repeated after the mode-2 snap so that the piece is
            ' checked at the position this mode gave it.
            For h = 1 To 61 Step +1
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                    triangle15_3.Enabled = True
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    triangle15_3.Enabled = True
                                    Exit Sub
                                End If


                            End If

                        End If
                    Next ctrl4
                Next
            Next
            ' Sheet for mode 2: row 1 pairs the neighbour's left value chiffre2g with this piece's
            ' right value chiffre1d. Rows 2 and 3, and the slashing, follow the mode-1 rules using
            ' the trd2 and trh2 flags.
            If trg2 = 1 Then
                Dim t = New calculseul 'Pour que le tableau apparaisse 
                t.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    t.chiffre1.Text = chiffre2g
                    t.chiffre2.Text = chiffre1d
                    t.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        t.chiffre1.Text = chiffre2g
                        t.chiffre2.Text = chiffre1d
                    Else
                        t.chiffre1.Text = chiffre1d
                        t.chiffre2.Text = chiffre2g
                    End If
                    t.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        t.chiffre3.Text = chiffre3d
                        t.chiffre4.Text = chiffre1g
                        t.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        t.chiffre5.Text = chiffre4h
                        t.chiffre6.Text = chiffre1b
                        t.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            t.chiffre5.Text = chiffre4h
                            t.chiffre6.Text = chiffre1b
                        Else
                            t.chiffre5.Text = chiffre1b
                            t.chiffre6.Text = chiffre4h
                        End If
                        t.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            t.chiffre5.Text = chiffre4h
                            t.chiffre6.Text = chiffre1b
                        Else
                            t.chiffre5.Text = chiffre1b
                            t.chiffre6.Text = chiffre4h
                        End If
                        t.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            t.chiffre5.Text = chiffre4h
                            t.chiffre6.Text = chiffre1b
                        Else
                            t.chiffre5.Text = chiffre1b
                            t.chiffre6.Text = chiffre4h
                        End If
                        t.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    t.chiffre3.Text = "/"
                    t.chiffre4.Text = "/"
                    t.resultat2.Text = "/"
                    t.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    t.chiffre5.Text = "/"
                    t.chiffre6.Text = "/"
                    t.resultat3.Text = "/"
                    t.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    t.total.Text = "/"
                    t.total.Enabled = False
                End If
                If chiffremultiple = 1 Then 'Ajout d'un petit point dans le tableau si c'est le signe x ou :
                    t.m1.Text = nombrechiffre & " x"
                    t.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        t.m3.Text = nombrechiffre & " x"
                        t.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        t.m5.Text = nombrechiffre & " x"
                        t.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Mode 3 is tried only after both side modes failed and snaps the piece on top of a placed
        ' piece. The window needs Top - ctrl.Top + 53 and the Left difference both within ±10.
        ' Example: neighbour at Top 300, Left 100 and a drop at Top 250, Left 104 give 3 and 4, so
        ' the piece moves to Top 247, Left 100.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step +1
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle15_3.Top - ctrl.Top + 53 <= 10 And triangle15_3.Top - ctrl.Top + 53 >= -10 And triangle15_3.Left - ctrl.Left <= 10 And triangle15_3.Left - ctrl.Left >= -10 Then
                                    ' The lower piece's "h" key must give code 3 or 4; its number
                                    ' becomes chiffre2h, which row 1 pairs with this piece's
                                    ' bottom value.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle15_3.Top = ctrl.Top - 53
                                        triangle15_3.Left = ctrl.Left
                                        triangle15_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' A rejected code here ends the handler without changing
                                        ' Enabled, like the first scans of the other two modes.
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next ctrl
                Next b
            Next
            ' Left side neighbour at exactly 30 pixels less, read through its "d" key; code 2 or 4
            ' is required and the number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step +1
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_3.Left - 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If
                        Next ctrl2
                    Next d
                Next
            End If
            ' Right side neighbour at exactly 30 pixels more, read through its "g" key; code 1 or
            ' 4 is required and the number is stored in chiffre3g. A match here sets the same trd3
            ' flag as the left check.
            If trg3 = 1 Then
                For f = 1 To 61 Step +1
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle15_3.Left + 30 = ctrl3.Left And triangle15_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next ctrl3
                    Next g
                Next
            End If
            ' Overlap test for the mode-3 position, with the same self-exclusion by name as the
            ' earlier checks.
            For h = 1 To 61 Step +1
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                    triangle15_3.Enabled = True
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    triangle15_3.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next ctrl4
                Next
            Next
            ' Row 1 pairs the lower piece's number chiffre2h with this piece's bottom value
            ' chiffre1b under the selected operator.
            If trg3 = 1 Then
                Dim t = New calculseul 'Pour que le tableau apparaisse 
                t.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    t.chiffre1.Text = chiffre2h
                    t.chiffre2.Text = chiffre1b
                    t.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        t.chiffre1.Text = chiffre2h
                        t.chiffre2.Text = chiffre1b
                    Else
                        t.chiffre1.Text = chiffre1b
                        t.chiffre2.Text = chiffre2h
                    End If
                    t.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        t.chiffre1.Text = chiffre2h
                        t.chiffre2.Text = chiffre1b
                    Else
                        t.chiffre1.Text = chiffre1b
                        t.chiffre2.Text = chiffre2h
                    End If
                    t.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        t.chiffre1.Text = chiffre2h
                        t.chiffre2.Text = chiffre1b
                    Else
                        t.chiffre1.Text = chiffre1b
                        t.chiffre2.Text = chiffre2h
                    End If
                    t.signe1.Text = ":"
                End If
                ' Row 2 for mode 3 reads chiffre3d against the left value chiffre1g whenever trd3
                ' is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        t.chiffre3.Text = chiffre3d
                        t.chiffre4.Text = chiffre1g
                        t.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            t.chiffre3.Text = chiffre3d
                            t.chiffre4.Text = chiffre1g
                        Else
                            t.chiffre3.Text = chiffre1g
                            t.chiffre4.Text = chiffre3d
                        End If
                        t.signe2.Text = ":"
                    End If
                End If
                ' trh3 is assigned only by the reset at the top of this handler, so on this path
                ' row 3 always receives the slash filling below.
                If trh3 = 1 Then
                    If operation = 1 Then
                        t.chiffre5.Text = chiffre4h
                        t.chiffre6.Text = chiffre1b
                        t.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            t.chiffre5.Text = chiffre4h
                            t.chiffre6.Text = chiffre1b
                        Else
                            t.chiffre5.Text = chiffre1b
                            t.chiffre6.Text = chiffre4h
                        End If
                        t.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            t.chiffre5.Text = chiffre4h
                            t.chiffre6.Text = chiffre1b
                        Else
                            t.chiffre5.Text = chiffre1b
                            t.chiffre6.Text = chiffre4h
                        End If
                        t.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            t.chiffre5.Text = chiffre4h
                            t.chiffre6.Text = chiffre1b
                        Else
                            t.chiffre5.Text = chiffre1b
                            t.chiffre6.Text = chiffre4h
                        End If
                        t.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    t.chiffre3.Text = "/"
                    t.chiffre4.Text = "/"
                    t.resultat2.Text = "/"
                    t.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    t.chiffre5.Text = "/"
                    t.chiffre6.Text = "/"
                    t.resultat3.Text = "/"
                    t.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    t.total.Text = "/"
                    t.total.Enabled = False
                End If
                If chiffremultiple = 1 Then 'Ajout d'un petit point dans le tableau si c'est le signe x ou :
                    t.m1.Text = nombrechiffre & " x"
                    t.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        t.m3.Text = nombrechiffre & " x"
                        t.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        t.m5.Text = nombrechiffre & " x"
                        t.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' The counter rises by one per accepted drop. Modes 2 and 3 run only when the earlier
        ' modes failed, so at most one flag is set and the step is never more than one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' When no mode snapped, the piece returns to triangle15_2's position. Nothing on this path
        ' disabled it, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_3.Top = triangle15_2.Top
            triangle15_3.Left = triangle15_2.Left
        End If

    End Sub
End Class
