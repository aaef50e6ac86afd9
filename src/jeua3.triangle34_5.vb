' Handles the mouse button being released over the piece triangle34_5. A right click swaps it for
' triangle34_6. Any other button tries to place it against a piece already placed on Panel1, in
' three attempts taken in order: to the right of an anchor, to its left, then above it. A snap
' happens only when the piece lies within 10 pixels of the anchor and the anchor's touching edge
' passes the couleur test. After a snap, the code looks up exact neighbours, reads their edge
' numbers through chiffrage, and opens a calculseul window. That window pairs each number with
' this piece's own edge numbers under the current operation. The shared variables couleur1 and
' chiffre must be set before couleur_triangle and chiffrage run, and the tr* flags, reset on
' entry, decide which rows of the window are filled or masked.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release of triangle34_5. The second attempt runs only if the first found no
    ''' anchor, and the third only if neither side attempt did. Every Exit Sub below leaves the
    ''' placement counter unchanged and opens no window.
    ''' </summary>
    Private Sub triangle34_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_5.MouseUpEvent
        ' Button 2 swaps this piece for triangle34_6, and the placement code below does not run for
        ' triangle34_5 afterwards.
        If e.button = 2 Then
            Me.triangle34_5.Visible = False
            Me.triangle34_6.Visible = True
            ' BringToFront keeps the swapped-in piece drawn above the other pieces in the panel.
            Me.triangle34_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown. Button values other than 1 and 2 still reach
            ' the placement code with _mouseDown unchanged.
            _mouseDown = False
        End If
        ' All nine flags are reset on every release, so a previous drop never leaks into this one.
        ' Index 1, 2 and 3 match the three attempts. trg* marks the anchor found, trd* the side
        ' neighbour and trh* the lower neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers are 3 on the left, 2 on the right and 8 on the bottom.
        ' Each is the partner operand of a neighbour's number in the calculseul window.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1b = 8
        ' Attempt 1 looks for an anchor on the left: a placed piece with an even suffix sitting 30
        ' pixels to the left of where this piece was dropped. Names are built rather than
        ' iterated, so each of the 61 × 3 = 183 names scans the whole Panel1.Controls collection.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how these searches recognise a placed piece. An
                        ' anchor must also have its Top above socle1.Top minus the height of
                        ' triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix. For
                            ' "triangle12_4" it yields "12_4", so couleur1 becomes "coul12_4d",
                            ' the anchor's right edge. couleur_triangle runs after couleur1 is
                            ' set, and couleur is read next, so this order must hold.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance window is ±10 pixels on both axes around (ctrl.Left +
                            ' 30, ctrl.Top). Example: with the anchor at Left 100 and the piece
                            ' dropped at Left 138, 138 − 130 = 8 falls inside the window, so the
                            ' piece snaps to Left 130.
                            If triangle34_5.Top - ctrl.Top <= 10 And triangle34_5.Top - ctrl.Top >= -10 And triangle34_5.Left - (ctrl.Left + 30) <= 10 And triangle34_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts the anchor's right edge. Any other
                                ' value sends the piece back and ends the drop with no window and
                                ' no count.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage runs after chiffre is set, and its output chiffred
                                    ' is copied at once into chiffre2d, because later chiffrage
                                    ' calls reuse the same output variables.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece on coordinates derived from the
                                    ' anchor, which the exact-equality neighbour checks below rely
                                    ' on. Setting Enabled = False makes this piece count as
                                    ' placed.
                                    triangle34_5.Top = ctrl.Top
                                    triangle34_5.Left = ctrl.Left + 30
                                    triangle34_5.Enabled = False
                                    ' The scan does not stop at a match. If a later name also
                                    ' falls inside the window of the new position, it snaps again
                                    ' and overwrites chiffre2d.
                                    trg1 = 1
                                Else
                                    ' The piece returns to the current position of triangle34_2.
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour: with the piece snapped, a placed piece exactly 30 pixels to its right,
        ' with the same Top and no tolerance, is looked up and its left ("g") edge is tested.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle34_5.Left + 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
                                    ' couleur 2 or 4 accepts a left edge. On a mismatch the whole
                                    ' placement is undone: the position is reset and Enabled is
                                    ' restored, so the piece can be dragged again.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired in row 2 with this piece's right
                                        ' number, chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        triangle34_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower neighbour: a placed piece exactly 53 pixels below with the same Left. Its "h" edge
        ' must give couleur 1 or 4, and its number goes to chiffre4h, to be paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the vertical offset between this piece and the piece under
                                ' it, used in every lower-neighbour lookup and in attempt 3's
                                ' snap.
                                If triangle34_5.Top + 53 = ctrl3.Top And triangle34_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        triangle34_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check across the odd suffixes 1, 3 and 5. If any placed piece sits at exactly
        ' this piece's position, the drop is rejected. It runs even when attempt 1 found no
        ' anchor. Excluding its own name stops triangle34_5 from matching itself, since its suffix
        ' is odd too.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then
                                triangle34_5.Enabled = True
                                triangle34_5.Top = triangle34_2.Top
                                triangle34_5.Left = triangle34_2.Left
                                triangle34_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created on each successful drop. Show is called before its
        ' fields are filled.
        If trg1 = 1 Then
            Dim formulaire9 As New calculseul
            formulaire9.Show()
            'gauche
            If operation = 1 Then
                formulaire9.chiffre1.Text = chiffre2d
                formulaire9.chiffre2.Text = chiffre1g
                formulaire9.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: with chiffre2d 5 and chiffre1g 3 the row reads 5 − 3; with chiffre2d 2
                ' it reads 3 − 2.
                If chiffre2d > chiffre1g Then
                    formulaire9.chiffre1.Text = chiffre2d
                    formulaire9.chiffre2.Text = chiffre1g
                Else
                    formulaire9.chiffre1.Text = chiffre1g
                    formulaire9.chiffre2.Text = chiffre2d
                End If
                formulaire9.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns values in [0, 1), so Int(2 * Rnd() + 1) yields only 1 or 2, a coin
                ' flip for the operand order. Randomize reseeds on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    formulaire9.chiffre1.Text = chiffre2d
                    formulaire9.chiffre2.Text = chiffre1g
                Else
                    formulaire9.chiffre1.Text = chiffre1g
                    formulaire9.chiffre2.Text = chiffre2d
                End If
                formulaire9.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    formulaire9.chiffre1.Text = chiffre2d
                    formulaire9.chiffre2.Text = chiffre1g
                Else
                    formulaire9.chiffre1.Text = chiffre1g
                    formulaire9.chiffre2.Text = chiffre2d
                End If
                formulaire9.signe1.Text = ":"
            End If
            'droit
            If trd1 = 1 Then
                If operation = 1 Then
                    formulaire9.chiffre3.Text = chiffre3g
                    formulaire9.chiffre4.Text = chiffre1d
                    formulaire9.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formulaire9.chiffre3.Text = chiffre3g
                        formulaire9.chiffre4.Text = chiffre1d
                    Else
                        formulaire9.chiffre3.Text = chiffre1d
                        formulaire9.chiffre4.Text = chiffre3g
                    End If
                    formulaire9.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formulaire9.chiffre3.Text = chiffre3g
                        formulaire9.chiffre4.Text = chiffre1d
                    Else
                        formulaire9.chiffre3.Text = chiffre1d
                        formulaire9.chiffre4.Text = chiffre3g
                    End If
                    formulaire9.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formulaire9.chiffre3.Text = chiffre3g
                        formulaire9.chiffre4.Text = chiffre1d
                    Else
                        formulaire9.chiffre3.Text = chiffre1d
                        formulaire9.chiffre4.Text = chiffre3g
                    End If
                    formulaire9.signe2.Text = ":"
                End If
            End If
            'haut
            If trh1 = 1 Then
                If operation = 1 Then
                    formulaire9.chiffre5.Text = chiffre4h
                    formulaire9.chiffre6.Text = chiffre1b
                    formulaire9.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        formulaire9.chiffre5.Text = chiffre4h
                        formulaire9.chiffre6.Text = chiffre1b
                    Else
                        formulaire9.chiffre5.Text = chiffre1b
                        formulaire9.chiffre6.Text = chiffre4h
                    End If
                    formulaire9.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formulaire9.chiffre5.Text = chiffre4h
                        formulaire9.chiffre6.Text = chiffre1b
                    Else
                        formulaire9.chiffre5.Text = chiffre1b
                        formulaire9.chiffre6.Text = chiffre4h
                    End If
                    formulaire9.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        formulaire9.chiffre5.Text = chiffre4h
                        formulaire9.chiffre6.Text = chiffre1b
                    Else
                        formulaire9.chiffre5.Text = chiffre1b
                        formulaire9.chiffre6.Text = chiffre4h
                    End If
                    formulaire9.signe3.Text = ":"
                End If
            End If
            'masquer
            If trd1 = 0 Then
                formulaire9.chiffre3.Text = "/"
                formulaire9.chiffre4.Text = "/"
                formulaire9.resultat2.Text = "/"
                formulaire9.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                formulaire9.chiffre5.Text = "/"
                formulaire9.chiffre6.Text = "/"
                formulaire9.resultat3.Text = "/"
                formulaire9.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With at least one
            ' neighbour it stays editable.
            If trd1 = 0 And trh1 = 0 Then
                formulaire9.total.Text = "/"
                formulaire9.total.Enabled = False
            End If
            'multiplication
            If chiffremultiple = 1 Then
                formulaire9.m1.Text = nombrechiffre & " x"
                formulaire9.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formulaire9.m3.Text = nombrechiffre & " x"
                    formulaire9.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    formulaire9.m5.Text = nombrechiffre & " x"
                    formulaire9.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only if attempt 1 found no anchor. Here the anchor is on the right: the
        ' target is ctrl.Left − 30 within ±10 pixels, and the anchor's left edge ("g") must give
        ' couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle34_5.Top - ctrl.Top <= 10 And triangle34_5.Top - ctrl.Top >= -10 And triangle34_5.Left - (ctrl.Left - 30) <= 10 And triangle34_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_5.Top = ctrl.Top
                                        triangle34_5.Left = ctrl.Left - 30
                                        triangle34_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt.
                                        gauche = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour: the piece exactly 30 pixels left of the snapped position. Its right
            ' edge ("d", couleur 3 or 4) gives chiffre3d, paired in row 2 with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_5.Left - 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour lookup, identical to attempt 1; it writes the same chiffre4h and
            ' sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle34_5.Top + 53 = ctrl3.Top And triangle34_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection as after attempt 1. It also runs when attempt 2 found no
            ' anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then
                                    triangle34_5.Enabled = True
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    triangle34_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the right anchor's left-edge number, chiffre2g, with this piece's right
            ' number, chiffre1d. Rows 2 and 3 follow the same operation rules and masking as the
            ' first window.
            If trg2 = 1 Then
                Dim formulaire10 As New calculseul
                formulaire10.Show()
                'gauche
                If operation = 1 Then
                    formulaire10.chiffre1.Text = chiffre2g
                    formulaire10.chiffre2.Text = chiffre1d
                    formulaire10.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        formulaire10.chiffre1.Text = chiffre2g
                        formulaire10.chiffre2.Text = chiffre1d
                    Else
                        formulaire10.chiffre1.Text = chiffre1d
                        formulaire10.chiffre2.Text = chiffre2g
                    End If
                    formulaire10.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formulaire10.chiffre1.Text = chiffre2g
                        formulaire10.chiffre2.Text = chiffre1d
                    Else
                        formulaire10.chiffre1.Text = chiffre1d
                        formulaire10.chiffre2.Text = chiffre2g
                    End If
                    formulaire10.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formulaire10.chiffre1.Text = chiffre2g
                        formulaire10.chiffre2.Text = chiffre1d
                    Else
                        formulaire10.chiffre1.Text = chiffre1d
                        formulaire10.chiffre2.Text = chiffre2g
                    End If
                    formulaire10.signe1.Text = ":"
                End If
                'droit
                If trd2 = 1 Then
                    If operation = 1 Then
                        formulaire10.chiffre3.Text = chiffre3d
                        formulaire10.chiffre4.Text = chiffre1g
                        formulaire10.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formulaire10.chiffre3.Text = chiffre3d
                            formulaire10.chiffre4.Text = chiffre1g
                        Else
                            formulaire10.chiffre3.Text = chiffre1g
                            formulaire10.chiffre4.Text = chiffre3d
                        End If
                        formulaire10.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formulaire10.chiffre3.Text = chiffre3d
                            formulaire10.chiffre4.Text = chiffre1g
                        Else
                            formulaire10.chiffre3.Text = chiffre1g
                            formulaire10.chiffre4.Text = chiffre3d
                        End If
                        formulaire10.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formulaire10.chiffre3.Text = chiffre3d
                            formulaire10.chiffre4.Text = chiffre1g
                        Else
                            formulaire10.chiffre3.Text = chiffre1g
                            formulaire10.chiffre4.Text = chiffre3d
                        End If
                        formulaire10.signe2.Text = ":"
                    End If
                End If
                'haut
                If trh2 = 1 Then
                    If operation = 1 Then
                        formulaire10.chiffre5.Text = chiffre4h
                        formulaire10.chiffre6.Text = chiffre1b
                        formulaire10.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formulaire10.chiffre5.Text = chiffre4h
                            formulaire10.chiffre6.Text = chiffre1b
                        Else
                            formulaire10.chiffre5.Text = chiffre1b
                            formulaire10.chiffre6.Text = chiffre4h
                        End If
                        formulaire10.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formulaire10.chiffre5.Text = chiffre4h
                            formulaire10.chiffre6.Text = chiffre1b
                        Else
                            formulaire10.chiffre5.Text = chiffre1b
                            formulaire10.chiffre6.Text = chiffre4h
                        End If
                        formulaire10.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formulaire10.chiffre5.Text = chiffre4h
                            formulaire10.chiffre6.Text = chiffre1b
                        Else
                            formulaire10.chiffre5.Text = chiffre1b
                            formulaire10.chiffre6.Text = chiffre4h
                        End If
                        formulaire10.signe3.Text = ":"
                    End If
                End If
                'masquer
                If trd2 = 0 Then
                    formulaire10.chiffre3.Text = "/"
                    formulaire10.chiffre4.Text = "/"
                    formulaire10.resultat2.Text = "/"
                    formulaire10.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    formulaire10.chiffre5.Text = "/"
                    formulaire10.chiffre6.Text = "/"
                    formulaire10.resultat3.Text = "/"
                    formulaire10.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    formulaire10.total.Text = "/"
                    formulaire10.total.Enabled = False
                End If
                'multiplication
                If chiffremultiple = 1 Then
                    formulaire10.m1.Text = nombrechiffre & " x"
                    formulaire10.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formulaire10.m3.Text = nombrechiffre & " x"
                        formulaire10.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        formulaire10.m5.Text = nombrechiffre & " x"
                        formulaire10.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only if both side attempts failed, and the anchor is below. The test
        ' rearranges to this piece's Top lying within 10 pixels of ctrl.Top − 53. Example: with
        ' the anchor at Top 300 and the piece at Top 250, 250 − 300 + 53 = 3, so the piece snaps
        ' to Top 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor's "h" edge touches this piece's bottom edge, so its
                                ' couleur must be 1 or 4 and its number pairs with chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle34_5.Top - ctrl.Top + 53 <= 10 And triangle34_5.Top - ctrl.Top + 53 >= -10 And triangle34_5.Left - ctrl.Left <= 10 And triangle34_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The same Left and 53 pixels higher put this piece
                                        ' directly on top of the anchor.
                                        triangle34_5.Top = ctrl.Top - 53
                                        triangle34_5.Left = ctrl.Left
                                        triangle34_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'droit
            If trg3 = 1 Then
                ' Checks the piece exactly 30 pixels to the left. Its right edge ("d", couleur 3
                ' or 4) gives chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_5.Left - 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Checks the piece exactly 30 pixels to the right by its left edge ("g", couleur 2 or
            ' 4). A match also sets trd3 and stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_5.Left + 30 = ctrl3.Left And triangle34_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection again, also reached when attempt 3 found no anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left And ctrl4.Name <> "triangle34_5" Then
                                    triangle34_5.Enabled = True
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    triangle34_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the lower anchor's "h" number, chiffre2h, with chiffre1b. trh3 is not
            ' set in this attempt, so the row 3 block is skipped and row 3 is masked.
            If trg3 = 1 Then
                Dim formulaire11 As New calculseul
                formulaire11.Show()
                'haut
                If operation = 1 Then
                    formulaire11.chiffre1.Text = chiffre2h
                    formulaire11.chiffre2.Text = chiffre1b
                    formulaire11.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        formulaire11.chiffre1.Text = chiffre2h
                        formulaire11.chiffre2.Text = chiffre1b
                    Else
                        formulaire11.chiffre1.Text = chiffre1b
                        formulaire11.chiffre2.Text = chiffre2h
                    End If
                    formulaire11.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formulaire11.chiffre1.Text = chiffre2h
                        formulaire11.chiffre2.Text = chiffre1b
                    Else
                        formulaire11.chiffre1.Text = chiffre1b
                        formulaire11.chiffre2.Text = chiffre2h
                    End If
                    formulaire11.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        formulaire11.chiffre1.Text = chiffre2h
                        formulaire11.chiffre2.Text = chiffre1b
                    Else
                        formulaire11.chiffre1.Text = chiffre1b
                        formulaire11.chiffre2.Text = chiffre2h
                    End If
                    formulaire11.signe1.Text = ":"
                End If
                'droit
                If trd3 = 1 Then
                    ' Row 2 shows chiffre3d, the left neighbour's number, against this piece's
                    ' left number, chiffre1g.
                    If operation = 1 Then
                        formulaire11.chiffre3.Text = chiffre3d
                        formulaire11.chiffre4.Text = chiffre1g
                        formulaire11.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formulaire11.chiffre3.Text = chiffre3d
                            formulaire11.chiffre4.Text = chiffre1g
                        Else
                            formulaire11.chiffre3.Text = chiffre1g
                            formulaire11.chiffre4.Text = chiffre3d
                        End If
                        formulaire11.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formulaire11.chiffre3.Text = chiffre3d
                            formulaire11.chiffre4.Text = chiffre1g
                        Else
                            formulaire11.chiffre3.Text = chiffre1g
                            formulaire11.chiffre4.Text = chiffre3d
                        End If
                        formulaire11.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formulaire11.chiffre3.Text = chiffre3d
                            formulaire11.chiffre4.Text = chiffre1g
                        Else
                            formulaire11.chiffre3.Text = chiffre1g
                            formulaire11.chiffre4.Text = chiffre3d
                        End If
                        formulaire11.signe2.Text = ":"
                    End If
                End If
                'haut
                If trh3 = 1 Then
                    If operation = 1 Then
                        formulaire11.chiffre5.Text = chiffre4h
                        formulaire11.chiffre6.Text = chiffre1b
                        formulaire11.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            formulaire11.chiffre5.Text = chiffre4h
                            formulaire11.chiffre6.Text = chiffre1b
                        Else
                            formulaire11.chiffre5.Text = chiffre1b
                            formulaire11.chiffre6.Text = chiffre4h
                        End If
                        formulaire11.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formulaire11.chiffre5.Text = chiffre4h
                            formulaire11.chiffre6.Text = chiffre1b
                        Else
                            formulaire11.chiffre5.Text = chiffre1b
                            formulaire11.chiffre6.Text = chiffre4h
                        End If
                        formulaire11.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            formulaire11.chiffre5.Text = chiffre4h
                            formulaire11.chiffre6.Text = chiffre1b
                        Else
                            formulaire11.chiffre5.Text = chiffre1b
                            formulaire11.chiffre6.Text = chiffre4h
                        End If
                        formulaire11.signe3.Text = ":"
                    End If
                End If
                'masquer
                If trd3 = 0 Then
                    formulaire11.chiffre3.Text = "/"
                    formulaire11.chiffre4.Text = "/"
                    formulaire11.resultat2.Text = "/"
                    formulaire11.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    formulaire11.chiffre5.Text = "/"
                    formulaire11.chiffre6.Text = "/"
                    formulaire11.resultat3.Text = "/"
                    formulaire11.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    formulaire11.total.Text = "/"
                    formulaire11.total.Enabled = False
                End If
                'multiplication
                If chiffremultiple = 1 Then
                    formulaire11.m1.Text = nombrechiffre & " x"
                    formulaire11.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formulaire11.m3.Text = nombrechiffre & " x"
                        formulaire11.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        formulaire11.m5.Text = nombrechiffre & " x"
                        formulaire11.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per successful drop, whichever attempt placed the piece, and its
        ' value is shown in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            Me.compteur.Text = compteurtriangle
        End If
        ' No anchor was found by any attempt. The piece goes back to triangle34_2's position and
        ' is left enabled for another drag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle34_5.Top = triangle34_2.Top
            Me.triangle34_5.Left = triangle34_2.Left
        End If
    End Sub
End Class
