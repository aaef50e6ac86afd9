' Handles the mouse release for the piece triangle25_1 on Panel1. A right click swaps it for
' triangle25_2, and any other release tries to snap it against a piece that is already placed.
' Placed pieces are recognised by Enabled = False. Each neighbour's edge is looked up by building
' a "coul…" name and calling couleur_triangle and chiffrage, whose results come back through the
' shared fields couleur, chiffred, chiffreg and chiffreh. Three snaps are tried in order, each
' only if the earlier ones failed: to the right of a placed piece, to its left, then above it. A
' successful snap opens a calculseul window with one arithmetic row per matched edge and bumps the
' counter, and any rejection sends the piece back to triangle25_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything after the right-button branch works only from triangle25_1's current Top and
    ''' Left, so the result depends solely on where the control sits when the button is released.
    ''' </summary>
    Private Sub triangle25_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_1.MouseUpEvent
        ' Button 2 is the right button. The piece is swapped for triangle25_2, which is brought to
        ' the front so other controls do not cover it. The rest of the handler does not run after
        ' the swap.
        If e.button = 2 Then
            triangle25_1.Visible = False
            triangle25_2.Visible = True
            triangle25_2.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is cleared only for the left button; a release of any other button except
            ' the right one still runs all the placement logic below without touching it.
            _mouseDown = False
        End If

        ' The nine flags are shared state reused on every release, so they are zeroed first; trgN
        ' marks the snap of attempt N, and trdN and trhN mark the extra neighbours found after
        ' that snap, which switch on rows two and three of the window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own three edge values; each is later paired with the value read
        ' from a touching neighbour's edge to form one row in the calculation window.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 9

        ' First attempt: build every even-suffixed name from triangle1_2 to triangle61_6 (a =
        ' 1..61, b = 2, 4, 6) and match it by name against Panel1's controls, so names with no
        ' control never match; each of the 183 names walks the whole control collection.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (Enabled = False) count, and only those whose Top is
                        ' more than one piece height above socle1's Top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-letter prefix "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d"; couleur_triangle is
                            ' called with that name set and couleur is read right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Tolerance test: triangle25_1 must lie within 10 px, both ways, of
                            ' the spot 30 px right of ctrl; with ctrl at Left 100, Top 200 and a
                            ' drop at Left 137, Top 205, the differences 7 and 5 pass and the
                            ' piece snaps to Left 130, Top 200.
                            If triangle25_1.Top - ctrl.Top <= 10 And triangle25_1.Top - ctrl.Top >= -10 And triangle25_1.Left - (ctrl.Left + 30) <= 10 And triangle25_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts this edge; any other value rejects
                                ' the drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre set to the same "d" name, and
                                    ' its value is taken from chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle25_1.Top = ctrl.Top
                                    triangle25_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' scans test on other pieces. The surrounding loops are not
                                    ' left, so the scan of the remaining names still continues.
                                    triangle25_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Enabled is not reset on this rejection, unlike the later
                                    ' ones, which run only after a snap has disabled the piece.
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With the piece snapped, look for a placed piece exactly 30 px to its right on the same
        ' Top and read that piece's "g" edge; exact equality is used, so only a neighbour aligned
        ' with the snapped position counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle25_1.Left + 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 is accepted; otherwise the snap is undone, the
                                    ' piece is re-enabled and moved back, and the handler ends
                                    ' without a window or a count.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g keeps the right neighbour's value, and trd1
                                        ' turns on row two of the window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        triangle25_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Next, look for a placed piece below; its "h" edge must give colour 1 or 4, and its value
        ' goes to chiffre4h for row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' With the piece at Top 200 this wants a placed piece at exactly
                                ' Top 253 with the same Left.
                                If triangle25_1.Top + 53 = ctrl3.Top And triangle25_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        triangle25_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check on odd-suffixed controls (_1, _3, _5): any placed one at exactly the same
        ' Top and Left rejects the drop. triangle25_1 has an odd suffix itself and is disabled
        ' after a snap, so it is excluded by name, or it would always collide with itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                triangle25_1.Enabled = True
                                triangle25_1.Top = triangle25_2.Top
                                triangle25_1.Left = triangle25_2.Left
                                triangle25_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a snap in this first attempt opens a window; the flags trd1 and trh1 decide which
        ' of the three rows get filled.
        If trg1 = 1 Then
            ' calcul is local, so each accepted drop gets its own window; Show is not modal, so
            ' the fields are filled right after it opens.
            Dim calcul = New calculseul()
            calcul.Show()

            ' operation picks the sign: 1 "+", 2 "-", 3 "x", 4 ":"; any other value writes nothing
            ' into row one.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first; with chiffre2d = 3 and chiffre1g =
                ' 9 the row reads 9 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else : calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, choosing at random which factor is written first; Randomize reseeds from
                ' the system timer on each call.
                Randomize() : mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else : calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else : calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row two pairs the right neighbour's chiffre3g with this piece's chiffre1d, with the
            ' same sign and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else : calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row three pairs chiffre4h from the piece below with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else : calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else : calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else : calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in all its boxes, and its result box is
            ' disabled so it cannot be answered.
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

            ' With only row one present, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of the rows that exist gets
            ' nombrechiffre followed by " x"; with nombrechiffre = 3 they read "3 x". Labels of
            ' rows marked "/" are left untouched.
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

        ' Second attempt, tried only when the first found nothing: snap the piece 30 px to the
        ' left of a placed piece and read that piece's "g" edge, which must give colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Same ±10 px tolerance, measured against ctrl.Left - 30; with
                                ' ctrl at Left 200 a drop at Left 163 gives -7 and snaps to Left
                                ' 170.
                                If triangle25_1.Top - ctrl.Top <= 10 And triangle25_1.Top - ctrl.Top >= -10 And triangle25_1.Left - (ctrl.Left - 30) <= 10 And triangle25_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_1.Top = ctrl.Top
                                        triangle25_1.Left = ctrl.Left - 30
                                        triangle25_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Then look for a placed piece exactly 30 px to the left whose "d" edge gives colour 2
            ' or 4; its value becomes chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' With the piece snapped to Left 170, the neighbour must sit
                                    ' at exactly Left 140 and the same Top.
                                    If triangle25_1.Left - 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece below is checked exactly as in the first attempt and fills the same
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle25_1.Top + 53 = ctrl3.Top And triangle25_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the first attempt, run on the position this attempt may
            ' have snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                    triangle25_1.Enabled = True
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    triangle25_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second window: row one pairs chiffre2g with chiffre1d, row two pairs chiffre3d with
            ' chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcul2 = New calculseul()
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same random choice of factor order as in the first window.
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else : calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If


                ' Row two uses the left neighbour's chiffre3d against chiffre1g; subtraction and
                ' division again put the larger value first.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else : calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If

                ' Row three is built exactly as in the first window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else : calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked with "/" and disabled, keyed on this attempt's flags.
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

                ' The same nombrechiffre labels as in the first window, limited to the rows this
                ' attempt matched.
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

        ' Third attempt, only when neither horizontal snap worked: place the piece directly above
        ' a placed piece. The test keeps Top within 10 px of ctrl.Top - 53; with ctrl.Top = 300 a
        ' drop at Top 250 gives 3 and snaps to 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle25_1.Top - ctrl.Top + 53 <= 10 And triangle25_1.Top - ctrl.Top + 53 >= -10 And triangle25_1.Left - ctrl.Left <= 10 And triangle25_1.Left - ctrl.Left >= -10 Then
                                    ' The lower piece's "h" edge must give colour 1 or 4; its
                                    ' value becomes chiffre2h for row one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top is set 53 px above the lower piece, the same
                                        ' vertical step the other attempts use when they look for
                                        ' a piece below.
                                        triangle25_1.Top = ctrl.Top - 53
                                        triangle25_1.Left = ctrl.Left
                                        triangle25_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_1.Top = triangle25_2.Top
                                        triangle25_1.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Then look for a placed piece exactly 30 px to the left whose "d" edge gives colour 2
            ' or 4; it fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' With the piece snapped to Left 100, this wants a placed
                                    ' piece at exactly Left 70 and the same Top.
                                    If triangle25_1.Left - 30 = ctrl2.Left And triangle25_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A mismatch in this check undoes the placement the same way the other neighbour
            ' checks do.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle25_1.Left + 30 = ctrl3.Left And triangle25_1.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle25_1.Top = triangle25_2.Top
                                            triangle25_1.Left = triangle25_2.Left
                                            triangle25_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check, run on the position chosen by the vertical snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_1.Top = ctrl4.Top And triangle25_1.Left = ctrl4.Left And ctrl4.Name <> "triangle25_1" Then
                                    triangle25_1.Enabled = True
                                    triangle25_1.Top = triangle25_2.Top
                                    triangle25_1.Left = triangle25_2.Left
                                    triangle25_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Third window: row one pairs chiffre2h with chiffre1b, and row two pairs chiffre3d
            ' with chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 = New calculseul()
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same random choice of factor order as in the other windows.
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else : calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If


                ' Row two follows the same sign and larger-first rules as the second window.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else : calcul3.chiffre3.Text = chiffre1g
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
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else : calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows left unmatched by this attempt are blanked and disabled as in the other
                ' windows.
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

                ' The nombrechiffre labels are set only for the rows this attempt matched.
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
        ' Each later attempt runs only when the earlier flags are 0, so at most one attempt
        ' succeeds and the counter rises by one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No snap happened, so Enabled was not changed in this call; the piece only returns to
        ' triangle25_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_1.Top = triangle25_2.Top
            triangle25_1.Left = triangle25_2.Left
        End If
    End Sub
End Class
