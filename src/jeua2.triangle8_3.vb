' Handles the release of the draggable triangle piece triangle8_3 on Panel1, snapping it beside a
' triangle that is already placed and building an arithmetic exercise from the digits that meet at
' the shared edges. A right-button release swaps the piece for triangle8_4. Otherwise up to three
' attachment attempts run in a fixed order: a placed triangle to the piece's left, then one to its
' right, then one below it, and the first that snaps is used. Each attempt scans the panel by
' building control names, checks colour fit through the shared fields couleur1, couleur_triangle
' and couleur, and fetches digits through chiffre and chiffrage. A colour clash or an overlap with
' an odd-indexed placed triangle sends the piece back to triangle8_2's position and exits;
' otherwise a calculseul form is filled according to operation and compteurtriangle is increased.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece. e.button is tested for 2 and then for
    ''' 1; any other value follows the snapping path without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle8_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_3.MouseUpEvent
        ' Button 2 swaps the piece for its triangle8_4 counterpart and skips all snapping.
        ' BringToFront keeps the shown piece above overlapping triangles in Panel1's z-order.
        If e.button = 2 Then
            triangle8_3.Visible = False : triangle8_4.Visible = True : triangle8_4.BringToFront()
            Exit Sub
        End If
        ' Clearing the shared _mouseDown flag marks the drag as finished.
        If e.button = 1 Then _mouseDown = False
        ' The nine flags record which attempt snapped (trg1 to trg3) and whether an extra side
        ' neighbour (trd) or a neighbour below (trh) matched. They are shared fields, so they must
        ' be reset on every release, or the previous drop would leak into this one.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the fixed digits on the piece's three edges. chiffre1g is paired with a
        ' neighbour on its left, chiffre1d with one on its right, and chiffre1b with one below it.
        chiffre1g = 7 : chiffre1d = 1 : chiffre1b = 2

        ' The first attempt looks for a placed triangle to the piece's left. Only names ending in
        ' _2, _4 or _6 with indices 1 to 61 are tried, and the whole panel is walked once per
        ' candidate name, which makes 183 scans.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled triangle is one already snapped into place. The height test
                        ' keeps only targets whose top is more than one triangle height above
                        ' socle1; for example, with socle1.Top 500 and a height of 53, the
                        ' target's Top must be below 447.
                        If ctrl.enabled = False And ctrl.top < socle1.Top - triangle1_1.height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d", the key of that triangle's d-edge
                            ' colour.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' before it.
                            couleur_triangle()
                            ' The snap window requires the piece's top-left to lie within 10
                            ' pixels, on both axes, of the slot 30 pixels right of the target.
                            ' Example: a target at Left 100, Top 200 gives the slot 130,200, and a
                            ' piece at 135,195 differs by 5 and -5, so it snaps.
                            If triangle8_3.Top - ctrl.Top <= 10 And triangle8_3.Top - ctrl.Top >= -10 And triangle8_3.Left - (ctrl.Left + 30) <= 10 And triangle8_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted by every edge check in this handler;
                                ' otherwise the target's d edge must be colour 1.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage works from the name placed in chiffre, and the
                                    ' next line reads chiffred, so the value is copied into
                                    ' chiffre2d before a later chiffrage call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage()
                                    chiffre2d = chiffred
                                    triangle8_3.Top = ctrl.Top
                                    ' Disabling the piece marks it as placed, which is also the
                                    ' condition other drops use to treat a triangle as a target.
                                    triangle8_3.Left = ctrl.Left + 30 : triangle8_3.Enabled = 0 : trg1 = 1
                                Else
                                    ' A colour clash puts the piece back at triangle8_2's spot and
                                    ' ends the handler before any dialog is shown or the counter
                                    ' is updated.
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This runs only after a left snap. The piece now sits on exact grid coordinates, so the
        ' neighbour tests below use equality instead of a tolerance window.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A candidate whose Left is the piece's Left plus 30 on the same
                                ' Top sits directly to the piece's right.
                                If triangle8_3.Left + 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then
                                    ' The right neighbour's g edge must be colour 2 or 4. Its
                                    ' digit becomes chiffre3g, and trd1 records the match.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a clash the piece, which the snap already disabled,
                                        ' is re-enabled and sent back so it can be dragged again.
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next comes a placed triangle 53 pixels lower at the same Left, directly below the piece.
        ' Its h edge must be colour 3 or 4, and its digit goes into chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle8_3.Top + 53 = ctrl3.Top And triangle8_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap guard tries the odd-indexed names (_1, _3, _5) for a disabled triangle at
        ' exactly the piece's position. It runs before the dialog and the counter, so an
        ' overlapping drop shows no exercise and is not counted.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' The name test stops the piece from matching itself, because
                            ' triangle8_3 is one of the odd-indexed names in this range.
                            If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.name <> "triangle8_3" Then : triangle8_3.Enabled = True
                                triangle8_3.Top = triangle8_2.Top
                                triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful left snap opens one calculseul form. Its first row pairs the left
        ' neighbour's digit with chiffre1g.
        If trg1 = 1 Then
            Dim g As New calculseul             ' calcul sous l'objet
            g.Show()

            ' operation selects the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any
            ' other value leaves the row's operand and sign fields as they are.
            If operation = 1 Then
                g.chiffre1.text = chiffre2d
                g.chiffre2.Text = chiffre1g : g.signe1.text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger digit goes first, so the expected result is not
                ' negative; for example, chiffre2d 3 against chiffre1g 7 shows 7 - 3.
                If chiffre2d > chiffre1g Then
                    g.chiffre1.Text = chiffre2d : g.chiffre2.text = chiffre1g
                Else : g.chiffre1.Text = chiffre1g : g.chiffre2.text = chiffre2d
                End If
                g.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This picks at random which factor is shown first.
                Randomize() : mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    g.chiffre1.Text = chiffre2d : g.chiffre2.text = chiffre1g
                Else
                    g.chiffre1.Text = chiffre1g : g.chiffre2.text = chiffre2d
                End If
                g.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger digit first, so with positive digits the quotient
                ' is at least 1.
                If chiffre2d > chiffre1g Then
                    g.chiffre1.Text = chiffre2d : g.chiffre2.text = chiffre1g
                Else : g.chiffre1.text = chiffre1g : g.chiffre2.text = chiffre2d
                End If
                g.signe1.Text = ":"
            End If

            ' The second row is filled only when a right neighbour matched. It uses the same sign
            ' rules and pairs chiffre3g with the piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    g.chiffre3.Text = chiffre3g
                    g.chiffre4.Text = chiffre1d : g.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        g.chiffre3.Text = chiffre3g : g.chiffre4.Text = chiffre1d
                    Else : g.chiffre3.Text = chiffre1d : g.chiffre4.Text = chiffre3g
                    End If
                    g.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        g.chiffre3.Text = chiffre3g : g.chiffre4.Text = chiffre1d
                    Else
                        g.chiffre3.Text = chiffre1d : g.chiffre4.Text = chiffre3g
                    End If
                    g.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        g.chiffre3.Text = chiffre3g : g.chiffre4.Text = chiffre1d
                    Else : g.chiffre3.Text = chiffre1d : g.chiffre4.Text = chiffre3g
                    End If
                    g.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b under the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    g.chiffre5.Text = chiffre4h
                    g.chiffre6.Text = chiffre1b : g.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        g.chiffre5.text = chiffre4h : g.chiffre6.Text = chiffre1b
                    Else
                        g.chiffre5.text = chiffre1b : g.chiffre6.Text = chiffre4h
                    End If
                    g.signe3.text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        g.chiffre5.text = chiffre4h : g.chiffre6.Text = chiffre1b
                    Else
                        g.chiffre5.text = chiffre1b : g.chiffre6.Text = chiffre4h
                    End If
                    g.signe3.text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        g.chiffre5.text = chiffre4h : g.chiffre6.Text = chiffre1b
                    Else
                        g.chiffre5.text = chiffre1b : g.chiffre6.Text = chiffre4h
                    End If
                    g.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in its operands and answer, and its answer box
            ' is disabled so nothing can be typed there.
            If trd1 = 0 Then : g.chiffre3.text = "/"
                g.chiffre4.text = "/"
                g.resultat2.text = "/" : g.resultat2.enabled = 0
            End If
            If trh1 = 0 Then : g.chiffre5.text = "/"
                g.chiffre6.text = "/"
                g.resultat3.text = "/" : g.resultat3.enabled = 0
            End If
            ' When only the first row is in use, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then : g.total.Text = "/"
                g.total.enabled = 0
            End If

            ' When chiffremultiple is 1, each operand in use gets its m label set to nombrechiffre
            ' followed by " x". m1 and m2 are always set, while m3 to m6 are set only for rows
            ' that were filled.
            If chiffremultiple = 1 Then
                g.m1.text = nombrechiffre & " x"
                g.m2.text = nombrechiffre & " x"
                If trd1 = 1 Then : g.m3.Text = nombrechiffre & " x"
                    g.m4.text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then : g.m5.Text = nombrechiffre & " x"
                    g.m6.text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second attempt runs only if no left neighbour was snapped to. It uses the same scan,
        ' but the slot is 30 pixels left of the target, so the target ends up on the piece's right
        ' and its g edge must be colour 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.Top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a target at Left 100, Top 200 gives the slot 70,200,
                                ' and a piece at 62,205 differs by -8 and 5, so it snaps.
                                If triangle8_3.Top - ctrl.Top <= 10 And triangle8_3.Top - ctrl.Top >= -10 And triangle8_3.Left - (ctrl.Left - 30) <= 10 And triangle8_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_3.Top = ctrl.Top
                                        ' gauche is set only on this path, and this handler never
                                        ' resets it.
                                        triangle8_3.Left = ctrl.Left - 30 : triangle8_3.Enabled = 0 : trg2 = 1 : gauche = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the target on the right, the extra neighbour is sought 30 pixels to the left on
            ' the same row. Its d edge is checked for colour 1 or 4, and a match fills chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_3.Left - 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check for a neighbour below works as in the first attempt: it reuses chiffre4h
            ' and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle8_3.Top + 53 = ctrl3.Top And triangle8_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard repeats here and runs even when trg2 is 0, so it can also send
            ' back a piece that did not snap but lies exactly on a placed odd-indexed triangle.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.name <> "triangle8_3" Then
                                    triangle8_3.Enabled = True
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This dialog mirrors the first one with the sides swapped: row one pairs chiffre2g
            ' with chiffre1d, and row two pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim g As New calculseul             ' calcul sous l'objet
                g.Show()

                If operation = 1 Then
                    g.chiffre1.Text = chiffre2g
                    g.chiffre2.Text = chiffre1d : g.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        g.chiffre1.Text = chiffre2g : g.chiffre2.Text = chiffre1d
                    Else : g.chiffre1.Text = chiffre1d : g.chiffre2.Text = chiffre2g
                    End If
                    g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        g.chiffre1.Text = chiffre2g : g.chiffre2.Text = chiffre1d
                    Else
                        g.chiffre1.Text = chiffre1d : g.chiffre2.Text = chiffre2g
                    End If
                    g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        g.chiffre1.Text = chiffre2g : g.chiffre2.Text = chiffre1d
                    Else : g.chiffre1.Text = chiffre1d : g.chiffre2.Text = chiffre2g
                    End If
                    g.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        g.chiffre3.Text = chiffre3d
                        g.chiffre4.Text = chiffre1g : g.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            g.chiffre3.Text = chiffre3d : g.chiffre4.Text = chiffre1g
                        Else : g.chiffre3.Text = chiffre1g : g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            g.chiffre3.Text = chiffre3d : g.chiffre4.Text = chiffre1g
                        Else
                            g.chiffre3.Text = chiffre1g : g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            g.chiffre3.Text = chiffre3d : g.chiffre4.Text = chiffre1g
                        Else : g.chiffre3.Text = chiffre1g : g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        g.chiffre5.Text = chiffre4h
                        g.chiffre6.Text = chiffre1b : g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            g.chiffre5.Text = chiffre4h : g.chiffre6.Text = chiffre1b
                        Else : g.chiffre5.Text = chiffre1b : g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            g.chiffre5.Text = chiffre4h : g.chiffre6.Text = chiffre1b
                        Else
                            g.chiffre5.Text = chiffre1b : g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            g.chiffre5.Text = chiffre4h : g.chiffre6.Text = chiffre1b
                        Else : g.chiffre5.text = chiffre1b : g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.text = ":"
                    End If
                End If

                ' Rows without a match and the total are blanked and disabled in the same way as
                ' in the first attempt.
                If trd2 = 0 Then : g.chiffre3.text = "/"
                    g.chiffre4.text = "/"
                    g.resultat2.text = "/" : g.resultat2.enabled = 0
                End If
                If trh2 = 0 Then
                    g.chiffre5.Text = "/"
                    g.chiffre6.Text = "/"
                    g.resultat3.Text = "/" : g.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then : g.total.text = "/"
                    g.total.enabled = 0
                End If

                If chiffremultiple = 1 Then
                    g.m1.text = nombrechiffre & " x"
                    g.m2.text = nombrechiffre & " x"
                    If trd2 = 1 Then : g.m3.Text = nombrechiffre & " x"
                        g.m4.text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then : g.m5.Text = nombrechiffre & " x"
                        g.m6.text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third attempt runs only when neither side snapped. The piece is matched so that the
        ' target lies 53 pixels below it at the same Left, and the target's h edge must be colour
        ' 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.Top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the piece's top with the slot above the
                                ' target. Example: a target at Top 300, Left 100 gives the slot
                                ' 247,100, and a piece at 250,95 yields 3 and -5, so it snaps to
                                ' Top 247.
                                If triangle8_3.Top - ctrl.Top + 53 <= 10 And triangle8_3.Top - ctrl.Top + 53 >= -10 And triangle8_3.Left - ctrl.Left <= 10 And triangle8_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" : chiffrage()
                                        chiffre2h = chiffreh
                                        triangle8_3.Top = ctrl.Top - 53
                                        triangle8_3.Left = ctrl.Left : triangle8_3.Enabled = 0 : trg3 = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a vertical snap, a left neighbour is sought 30 pixels to the left and checked
            ' on its d edge. A match fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_3.Left - 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A right neighbour 30 pixels to the right is checked on its g edge. A match fills
            ' chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_3.Left + 30 = ctrl3.Left And triangle8_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.name <> "triangle8_3" Then : triangle8_3.Enabled = True
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left : triangle8_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one of this dialog pairs the lower triangle's chiffre2h with the piece's
            ' chiffre1b. Row two uses chiffre3d and chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim g As New calculseul             ' calcul sous l'objet
                g.Show()

                If operation = 1 Then
                    g.chiffre1.Text = chiffre2h
                    g.chiffre2.Text = chiffre1b : g.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        g.chiffre1.Text = chiffre2h : g.chiffre2.text = chiffre1b
                    Else : g.chiffre1.Text = chiffre1b : g.chiffre2.text = chiffre2h
                    End If
                    g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        g.chiffre1.Text = chiffre2h : g.chiffre2.Text = chiffre1b
                    Else
                        g.chiffre1.Text = chiffre1b : g.chiffre2.Text = chiffre2h
                    End If
                    g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        g.chiffre1.Text = chiffre2h : g.chiffre2.text = chiffre1b
                    Else : g.chiffre1.Text = chiffre1b : g.chiffre2.text = chiffre2h
                    End If
                    g.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        g.chiffre3.Text = chiffre3d
                        g.chiffre4.Text = chiffre1g : g.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            g.chiffre3.Text = chiffre3d : g.chiffre4.Text = chiffre1g
                        Else : g.chiffre3.Text = chiffre1g : g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            g.chiffre3.Text = chiffre3d : g.chiffre4.Text = chiffre1g
                        Else
                            g.chiffre3.Text = chiffre1g : g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            g.chiffre3.Text = chiffre3d : g.chiffre4.Text = chiffre1g
                        Else : g.chiffre3.text = chiffre1g : g.chiffre4.Text = chiffre3d
                        End If
                        g.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        g.chiffre5.Text = chiffre4h
                        g.chiffre6.Text = chiffre1b : g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            g.chiffre5.Text = chiffre4h : g.chiffre6.Text = chiffre1b
                        Else : g.chiffre5.Text = chiffre1b : g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            g.chiffre5.Text = chiffre4h : g.chiffre6.Text = chiffre1b
                        Else
                            g.chiffre5.Text = chiffre1b : g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            g.chiffre5.Text = chiffre4h : g.chiffre6.Text = chiffre1b
                        Else : g.chiffre5.text = chiffre1b : g.chiffre6.Text = chiffre4h
                        End If
                        g.signe3.text = ":"
                    End If
                End If

                ' Rows without a match and the total are blanked and disabled as in the other two
                ' attempts.
                If trd3 = 0 Then : g.chiffre3.text = "/"
                    g.chiffre4.Text = "/"
                    g.resultat2.Text = "/" : g.resultat2.enabled = 0
                End If
                If trh3 = 0 Then
                    g.chiffre5.Text = "/"
                    g.chiffre6.text = "/"
                    g.resultat3.text = "/" : g.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then : g.total.Text = "/"
                    g.total.enabled = 0
                End If

                ' The m labels get the same nombrechiffre prefix rule, applied only to the rows
                ' that are in use.
                If chiffremultiple = 1 Then
                    g.m1.text = nombrechiffre & " x"
                    g.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        g.m3.Text = nombrechiffre & " x"
                        g.m4.text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then : g.m5.Text = nombrechiffre & " x"
                        g.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter advances by one for each successful snap, whichever attempt made it. Drops
        ' that exited early never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1 : compteur.text = compteurtriangle
        End If

        ' If no attempt snapped, the piece returns to triangle8_2's position, the same home spot
        ' that every failure path in this handler uses.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_3.Top = triangle8_2.Top
            triangle8_3.Left = triangle8_2.Left
        End If
    End Sub
End Class
