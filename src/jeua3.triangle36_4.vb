' Handles the mouse release of the triangle36_4 piece. A right click swaps it for triangle36_5. A
' left release tries to attach it to an already placed (disabled) triangle in Panel1, in three
' positions tried in order: right of one, left of one, or 53 pixels below one. Each attempt snaps
' the piece and checks neighbours at fixed offsets, accepting one only when couleur_triangle, run
' after couleur1 is set to its key, leaves couleur at an allowed value; accepted values are
' fetched by setting chiffre and calling chiffrage. A match opens a calculseul form with up to
' three operand pairs, while a rejection or overlap sends the piece back to triangle36_1's
' position and exits.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle36_4. The flags that steer the rest of the handler
    ''' are cleared on entry, so they only ever describe the current drop.
    ''' </summary>
    Private Sub triangle36_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_4.MouseUpEvent

        ' A right click swaps in triangle36_5 and leaves. The placement logic below does not run.
        If e.button = 2 Then

            triangle36_4.Visible = False
            triangle36_5.Visible = True
            ' Brought to the front so triangle36_5 is drawn over any overlapping controls in the
            ' panel.
            triangle36_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release ends the drag. Buttons other than left and right fall through to the
        ' placement checks with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        ' trg1, trg2 and trg3 record which of the three placements matched. The trd and trh flags
        ' record which extra neighbours were accepted for it. The calculseul rows and the counter
        ' update depend only on these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Side values of this piece, paired against the neighbours' values in the calculseul rows;
        ' they are reassigned on every drop.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 6

        ' Placement 1 puts the piece to the right of a placed triangle. Only odd-suffixed names
        ' from triangle1_1 to triangle61_5 are candidates. Each name is found by a full scan of
        ' Panel1.Controls, and a name with no control is skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) candidates count, and only while the piece's Top
                        ' is above socle1's Top minus one triangle1_1 height. A lower drop skips
                        ' this whole search, so trg1 stays 0.
                        If ctrl.Enabled = False And triangle36_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the 8-character prefix, so triangle12_3
                            ' gives the key coul12_3d. couleur1 has to be set before
                            ' couleur_triangle runs, and couleur is read after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This allows ±10 pixels around the slot 30 pixels right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 and the piece
                            ' at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5, both in
                            ' range, so the piece snaps to Left 130, Top 200.
                            If triangle36_4.Top - ctrl.Top <= 10 And triangle36_4.Top - ctrl.Top >= -10 And triangle36_4.Left - (ctrl.Left + 30) <= 10 And triangle36_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The scan does not stop at the first match. Every placed
                                ' candidate within tolerance is tested in scan order, and one
                                ' whose couleur is not 3 or 4 rejects the drop even if an earlier
                                ' candidate was accepted.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key before chiffrage runs. chiffred is
                                    ' read afterwards and kept in chiffre2d for the first
                                    ' calculseul row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle36_4.Top = ctrl.Top
                                    triangle36_4.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the state this handler treats
                                    ' as placed in other triangles. That is why the overlap check
                                    ' below has to skip triangle36_4 by name.
                                    triangle36_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected side the piece goes back onto triangle36_1's
                                    ' position. Exiting here skips the form and the counter.
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' This looks for a right-hand neighbour of the snapped piece. Exact equality works because
        ' the piece now sits exactly 30 pixels from its anchor. The candidate sits exactly 30
        ' pixels further right and is checked through its g key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle36_4.Left + 30) = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                    ' Allowed values here are 1 or 4. The neighbour's value goes
                                    ' to chiffre3g for the second calculseul row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already snapped and disabled by this
                                        ' point, so it is re-enabled as well as moved back before
                                        ' leaving.
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        triangle36_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' This looks for a neighbour directly above: a placed triangle exactly 53 pixels higher at
        ' the same Left. It is checked through its b key with allowed values 2 or 4, and its value
        ' goes to chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle36_4.Top - 53) = ctrl3.Top And triangle36_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        triangle36_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Overlap check against placed even-suffixed triangles (_2, _4, _6). It runs whether or
        ' not the piece snapped, and after the neighbour searches. A drop onto an occupied slot is
        ' therefore undone even when every neighbour was accepted.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle36_4 itself has an even
                            ' suffix and, once snapped, is disabled at exactly its own position.
                            ' Without it every snapped drop would be undone.
                            If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And ctrl4.Name <> "triangle36_4" Then
                                triangle36_4.Enabled = True
                                triangle36_4.Top = triangle36_1.Top
                                triangle36_4.Left = triangle36_1.Left
                                triangle36_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Placement 1 succeeded. Each successful drop opens a new calculseul form; earlier ones
        ' are neither reused nor closed here.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation selects the sign. The first row pairs the anchor's d value with chiffre1g,
            ' the second pairs the right neighbour's g value with chiffre1d, and the third pairs
            ' the upper neighbour's b value with chiffre1h.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first, so the shown difference is
                ' never negative. Example: chiffre2d = 4 and chiffre1g = 6 fails 4 > 6, so the row
                ' reads 6 - 4. On a tie the piece's value comes first, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() lies in [0, 1), so Int(Rnd() * 2 + 1) is 1 or 2. It only decides which
                ' operand of the product is written first.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, with the same tie rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour was accepted; otherwise
            ' it is blanked further down.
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
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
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

            ' The third row comes from the upper neighbour and follows the same per-operation
            ' ordering as the first two.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' A missing side shows "/" in both operand fields and in resultat2, and resultat2 is
            ' also disabled, so only rows with real operands stay editable.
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

            ' With neither neighbour, total also shows "/" and is disabled. With at least one
            ' neighbour it is left as the form sets it up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x". Labels of blanked rows are left untouched.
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

        ' Placement 2 puts the piece to the left of a placed triangle and is tried only when
        ' placement 1 matched nothing. It mirrors placement 1, using the slot 30 pixels left of
        ' the candidate and the candidate's g key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 100, Top 200 and the piece at Left
                                ' 62, Top 208 give 62 - 70 = -8 and 208 - 200 = 8, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle36_4.Top - ctrl.Top <= 10 And triangle36_4.Top - ctrl.Top >= -10 And triangle36_4.Left - (ctrl.Left - 30) <= 10 And triangle36_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Allowed values for the anchor are 1 or 4, the same test the
                                    ' right-hand neighbour gets in placement 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_4.Top = ctrl.Top
                                        triangle36_4.Left = ctrl.Left - 30
                                        triangle36_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is neither read
                                        ' nor cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' This looks for a left-hand neighbour exactly 30 pixels left of the snapped piece. It
            ' is checked through its d key with allowed values 3 or 4, and its value goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle36_4.Left - 30) = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The upper-neighbour search is the same as in placement 1 but sets trh2; it also
            ' writes chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle36_4.Top - 53) = ctrl3.Top And triangle36_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap check is rerun here because the first one ran before placement 2 could
            ' snap the piece. It now tests the new position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And ctrl4.Name <> "triangle36_4" Then
                                    triangle36_4.Enabled = True
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    triangle36_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
            ' chiffre1h. The sign and ordering rules are the same as for placement 1.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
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
                    mul = Int(Rnd() * 2 + 1)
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

                ' Filled only when the left-hand neighbour was accepted.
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' Filled only when the upper neighbour was accepted.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows and the total are blanked by the same rules as for placement 1,
                ' keyed on trd2 and trh2.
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

        ' Placement 3 puts the piece below a placed triangle and is tried only when neither side
        ' placement matched. The slot is 53 pixels under the candidate, which is checked through
        ' its b key with allowed values 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a candidate at Left 60, Top 100 and the piece at Left
                                ' 55, Top 160 give 160 - 100 - 53 = 7 and 55 - 60 = -5, so the
                                ' piece snaps to Top 153, Left 60.
                                If triangle36_4.Top - ctrl.Top - 53 <= 10 And triangle36_4.Top - ctrl.Top - 53 >= -10 And triangle36_4.Left - (ctrl.Left) <= 10 And triangle36_4.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle36_4.Top = ctrl.Top + 53
                                        triangle36_4.Left = ctrl.Left
                                        triangle36_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' This looks for a left-hand neighbour of the lowered piece, using the same test as in
            ' placement 2. It fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle36_4.Left - 30) = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Here trh3 marks a right-hand neighbour, not one above. It is found exactly 30 pixels
            ' right through its g key with allowed values 1 or 4, and its value goes to chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle36_4.Left + 30) = ctrl3.Left And triangle36_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' This overlap check runs for the position placement 3 may have snapped to, with the
            ' same self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And ctrl4.Name <> "triangle36_4" Then
                                    triangle36_4.Enabled = True
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    triangle36_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d. The sign and ordering rules are the same as above.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' The second row holds the left-hand neighbour.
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
                        mul = Int(Rnd() * 2 + 1)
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

                ' In this placement the third row holds the right-hand neighbour.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows and the total are blanked as in the other placements, keyed on trd3
                ' and trh3.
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

        ' No placement matched, which includes a drop too low for any search. The piece returns to
        ' triangle36_1's position with no form and no counter change.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_4.Top = triangle36_1.Top
            triangle36_4.Left = triangle36_1.Left
        End If

        ' This is reached only when no rejection or overlap exited early, so compteurtriangle
        ' counts completed placements. compteur displays the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
