' Handles the release of the draggable piece triangle58_3 on Panel1. A right-click swaps it for
' triangle58_4; any other release tests the drop against pieces already placed on the board, which
' are the disabled controls whose names end in _2, _4 or _6. The checks run in a fixed order: a
' placed piece to the left of the drop, then one to its right, then one below it. The first one
' that accepts the drop gets triangle58_3 snapped beside it and disabled, and each other touching
' side is then checked and recorded. A colour code that does not match, or an odd-numbered placed
' piece already on the same spot, sends the piece back to triangle58_2's position and ends the
' handler. A successful snap opens a new calculseul form with one operation per touching side and
' increments the counter shown in compteur.
Imports System.Math
Imports System.Drawing.Imaging

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads and writes many form-level fields shared with couleur_triangle() and chiffrage():
    ''' couleur1 and chiffre are set before each call, and couleur, chiffreg, chiffred and chiffreh
    ''' are read right after it, so each call must directly follow its assignment.
    ''' </summary>
    Private Sub triangle58_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_3.MouseUpEvent
        ' The right button shows triangle58_4 in front instead. The rest of the handler does not run
        ' for triangle58_3.
        If e.button = 2 Then
            ' triangle58_4 is shown at whatever position it already has; this handler does not
            ' copy triangle58_3's coordinates to it.
            triangle58_3.Visible = False
            triangle58_4.Visible = True
            triangle58_4.BringToFront()
            Exit Sub
        End If
        ' The left button ends the drag; the placement checks below run for any button but the right
        ' one.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are cleared on every release. The 1, 2 and 3 groups belong to the
        ' left-neighbour, right-neighbour and below cases. In each group the g flag means the snap
        ' itself happened, and the d and h flags mean extra contacts were found; later blocks are
        ' gated on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers carried by triangle58_3 itself on its g, d and b sides. In the
        ' calculation form each one is paired with the number of the neighbour touching that side.
        ' Example with operation 1: a left neighbour whose d number is 5 gives the first row 5 +
        ' 1.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 8
        'verifie le triangle présent à gauche
        For a = 1 To 61
            ' Only the even suffixes 2, 4 and 6 are candidate neighbours. Odd-suffixed pieces such
            ' as this one are only tested later, for overlap. 61 values of a times 3 suffixes
            ' gives 183 names, and each name is compared against every control in Panel1.
            For b = 2 To 6 Step 2
                ' The name is built from the loop counters, for example a = 12 and b = 4 give
                ' "triangle12_4". A name with no matching control is simply never matched in the
                ' inner loop.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled means the piece is already placed. The Top limit keeps only
                        ' pieces lying more than one piece height above socle1. For example, with
                        ' socle1.Top = 500 and triangle1_1.Height = 53, ctrl.Top must be below
                        ' 447.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 skips the eight letters of "triangle"
                            ' and keeps the suffix: "triangle12_4" gives "12_4", so couleur1
                            ' becomes "coul12_4d". The length of 12 is larger than any suffix
                            ' built here, so the whole remainder is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" : couleur_triangle()
                            ' Accepts a drop within 10 pixels, in both directions, of the spot 30
                            ' pixels right of ctrl. Example: ctrl at Left 200, Top 100 gives a
                            ' target of (230, 100); a drop at (236, 95) passes, since 6 and -5
                            ' both lie between -10 and 10.
                            If triangle58_3.Top - ctrl.Top <= 10 And triangle58_3.Top - ctrl.Top >= -10 And triangle58_3.Left - (ctrl.Left + 30) <= 10 And triangle58_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' For the d side only codes 2 and 4 accept the contact. The loops
                                ' do not stop at a match, so a later qualifying piece within range
                                ' can move the piece again and overwrite chiffre2d.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage() because chiffred is
                                    ' read immediately after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap uses the exact neighbour coordinates. The contact
                                    ' checks below depend on this, since they compare with =
                                    ' rather than with a tolerance.
                                    triangle58_3.Top = ctrl.Top
                                    triangle58_3.Left = ctrl.Left + 30
                                    ' Disabling makes triangle58_3 count as placed, in the same
                                    ' way this handler recognises other placed pieces.
                                    triangle58_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejects the drop and goes back to triangle58_2's position.
                                    ' Exit Sub skips the counter and every later check.
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'remet en jeu les triangle du bas
        If trg1 = 1 Then
            ' This runs only after a left snap. It looks for a placed piece directly to the right
            ' and reads that piece's g-side colour.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" : couleur_triangle()
                                ' An exact match is required because the piece was just snapped.
                                ' Example: snapped at Left 230, Top 100, so the right neighbour
                                ' must sit at exactly (260, 100).
                                If triangle58_3.Left + 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then
                                    ' Any of the codes 1 to 4 accepts a g-side contact. Any other
                                    ' code undoes the whole placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing a snap also re-enables the piece, because it was
                                        ' disabled when it was snapped. Without this it would stay
                                        ' marked as placed at its home position.
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        triangle58_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'remet en jeu les triangle d'en haut 
        If trg1 = 1 Then
            ' Looks for a placed piece exactly 53 pixels below the snapped position and reads its
            ' h-side colour. Only codes 3 and 4 accept it.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                                ' Example: snapped at Top 100, Left 230, so the lower piece must
                                ' be at exactly (230, 153).
                                If triangle58_3.Top + 53 = ctrl3.Top And triangle58_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                        ' chiffre4h is shared by all three cases as the
                                        ' below-contact value paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        triangle58_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'verification d'un triangle
        For h = 1 To 61
            ' Overlap test against odd-suffixed pieces (1, 3, 5). It runs even when trg1 is 0; in
            ' that case the piece has not moved, so the raw drop position is compared exactly.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name check is needed because h = 58 and i = 3 produce this
                            ' control's own name, which always matches its own position.
                            If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle58_3" Then
                                ' Any exact overlap with another placed odd piece cancels the
                                ' move: the piece is re-enabled, goes home, and the handler ends
                                ' before any form is shown or counted.
                                triangle58_3.Enabled = True
                                triangle58_3.Top = triangle58_2.Top
                                triangle58_3.Left = triangle58_2.Left
                                triangle58_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'afichage calcul
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful left snap; it is not
            ' reused. Its fields are filled after Show, which works because Show does not block.
            Dim totaler As New calculseul
            totaler.Show()
            ' operation selects the sign for every row. A value outside 1 to 4 leaves the row's
            ' fields as the form creates them.
            If operation = 1 Then
                totaler.chiffre1.Text = chiffre2d
                totaler.chiffre2.Text = chiffre1g
                totaler.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger number is put first. Example: chiffre2d
                ' = 5 and chiffre1g = 1 give 5 - 1, and the reverse order would give the same row.
                If chiffre2d > chiffre1g Then
                    totaler.chiffre1.Text = chiffre2d
                    totaler.chiffre2.Text = chiffre1g
                Else
                    totaler.chiffre1.Text = chiffre1g
                    totaler.chiffre2.Text = chiffre2d
                End If
                totaler.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int yields 1 or
                ' 2. Example: Rnd = 0.7 gives 2.4, which becomes 2, and the operands are swapped.
                ' Multiplication order is random because the product does not depend on it.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    totaler.chiffre1.Text = chiffre2d
                    totaler.chiffre2.Text = chiffre1g
                Else
                    totaler.chiffre1.Text = chiffre1g
                    totaler.chiffre2.Text = chiffre2d
                End If
                totaler.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    totaler.chiffre1.Text = chiffre2d
                    totaler.chiffre2.Text = chiffre1g
                Else
                    totaler.chiffre1.Text = chiffre1g
                    totaler.chiffre2.Text = chiffre2d
                End If
                totaler.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's g number, chiffre3g, with this piece's d
            ' number. It is filled only when that contact was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    totaler.chiffre3.Text = chiffre3g
                    totaler.chiffre4.Text = chiffre1d
                    totaler.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        totaler.chiffre3.Text = chiffre3g
                        totaler.chiffre4.Text = chiffre1d
                    Else
                        totaler.chiffre3.Text = chiffre1d
                        totaler.chiffre4.Text = chiffre3g
                    End If
                    totaler.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        totaler.chiffre3.Text = chiffre3g
                        totaler.chiffre4.Text = chiffre1d
                    Else
                        totaler.chiffre3.Text = chiffre1d
                        totaler.chiffre4.Text = chiffre3g
                    End If
                    totaler.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        totaler.chiffre3.Text = chiffre3g
                        totaler.chiffre4.Text = chiffre1d
                    Else
                        totaler.chiffre3.Text = chiffre1d
                        totaler.chiffre4.Text = chiffre3g
                    End If
                    totaler.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's h number with this piece's b number, which
            ' is 8.
            If trh1 = 1 Then
                If operation = 1 Then
                    totaler.chiffre5.Text = chiffre4h
                    totaler.chiffre6.Text = chiffre1b
                    totaler.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        totaler.chiffre5.Text = chiffre4h
                        totaler.chiffre6.Text = chiffre1b
                    Else
                        totaler.chiffre5.Text = chiffre1b
                        totaler.chiffre6.Text = chiffre4h
                    End If
                    totaler.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        totaler.chiffre5.Text = chiffre4h
                        totaler.chiffre6.Text = chiffre1b
                    Else
                        totaler.chiffre5.Text = chiffre1b
                        totaler.chiffre6.Text = chiffre4h
                    End If
                    totaler.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        totaler.chiffre5.Text = chiffre4h
                        totaler.chiffre6.Text = chiffre1b
                    Else
                        totaler.chiffre5.Text = chiffre1b
                        totaler.chiffre6.Text = chiffre4h
                    End If
                    totaler.signe3.Text = ":"
                End If
            End If
            ' Rows with no contact are shown as "/" and their result boxes are disabled, so only
            ' real contacts can be answered.
            If trd1 = 0 Then
                totaler.chiffre3.Text = "/"
                totaler.chiffre4.Text = "/"
                totaler.resultat2.Text = "/"
                totaler.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                totaler.chiffre5.Text = "/"
                totaler.chiffre6.Text = "/"
                totaler.resultat3.Text = "/"
                totaler.resultat3.Enabled = False
            End If
            ' With only the first row present, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                totaler.total.Text = "/"
                totaler.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operands get the nombrechiffre prefix.
            ' Rows 2 and 3 get it only if their contact exists, matching the "/" rows above.
            If chiffremultiple = 1 Then
                totaler.m1.Text = nombrechiffre & " x"
                totaler.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    totaler.m3.Text = nombrechiffre & " x"
                    totaler.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    totaler.m5.Text = nombrechiffre & " x"
                    totaler.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'verifie le trinagle présent à droite
        If trg1 = 0 Then
            ' Right-neighbour case, tried only when no left neighbour accepted the drop. The
            ' target spot is 30 pixels left of ctrl, so triangle58_3 ends up to the left of that
            ' placed piece.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the neighbour's g side touches this piece, so any code from
                                ' 1 to 4 is accepted, as in the right-contact check of the first
                                ' case.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" : couleur_triangle()
                                ' Example: ctrl at (200, 100) gives a target of (170, 100); a drop
                                ' at (162, 108) passes, since -8 and 8 lie within 10.
                                If triangle58_3.Top - ctrl.Top <= 10 And triangle58_3.Top - ctrl.Top >= -10 And triangle58_3.Left - (ctrl.Left - 30) <= 10 And triangle58_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_3.Top = ctrl.Top
                                        triangle58_3.Left = ctrl.Left - 30
                                        triangle58_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the snap done, this checks for a placed piece exactly 30 pixels to the left and
            ' reads its d-side colour. Only codes 2 and 4 accept it; otherwise the placement is
            ' undone and the piece is re-enabled.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    If triangle58_3.Left - 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The below-contact check is the same as in the first case: an exact position 53
            ' pixels lower, and codes 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                                    If triangle58_3.Top + 53 = ctrl3.Top And triangle58_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap test sits outside the trg2 check, so it runs for every release that
            ' reached this block, whether or not a snap happened.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle58_3" Then
                                    triangle58_3.Enabled = True
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    triangle58_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The pairs are mirrored from the first case: the right neighbour's g number goes with
            ' this piece's d number, and the left contact's chiffre3d goes with chiffre1g.
            If trg2 = 1 Then
                Dim totalerg As New calculseul
                totalerg.Show()
                If operation = 1 Then
                    totalerg.chiffre1.Text = chiffre2g
                    totalerg.chiffre2.Text = chiffre1d
                    totalerg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        totalerg.chiffre1.Text = chiffre2g
                        totalerg.chiffre2.Text = chiffre1d
                    Else
                        totalerg.chiffre1.Text = chiffre1d
                        totalerg.chiffre2.Text = chiffre2g
                    End If
                    totalerg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        totalerg.chiffre1.Text = chiffre2g
                        totalerg.chiffre2.Text = chiffre1d
                    Else
                        totalerg.chiffre1.Text = chiffre1d
                        totalerg.chiffre2.Text = chiffre2g
                    End If
                    totalerg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        totalerg.chiffre1.Text = chiffre2g
                        totalerg.chiffre2.Text = chiffre1d
                    Else
                        totalerg.chiffre1.Text = chiffre1d
                        totalerg.chiffre2.Text = chiffre2g
                    End If
                    totalerg.signe1.Text = ":"
                End If
                ' Row 2 is filled from chiffre3d and chiffre1g only when the left contact was
                ' recorded in trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        totalerg.chiffre3.Text = chiffre3d
                        totalerg.chiffre4.Text = chiffre1g
                        totalerg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            totalerg.chiffre3.Text = chiffre3d
                            totalerg.chiffre4.Text = chiffre1g
                        Else
                            totalerg.chiffre3.Text = chiffre1g
                            totalerg.chiffre4.Text = chiffre3d
                        End If
                        totalerg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            totalerg.chiffre3.Text = chiffre3d
                            totalerg.chiffre4.Text = chiffre1g
                        Else
                            totalerg.chiffre3.Text = chiffre1g
                            totalerg.chiffre4.Text = chiffre3d
                        End If
                        totalerg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            totalerg.chiffre3.Text = chiffre3d
                            totalerg.chiffre4.Text = chiffre1g
                        Else
                            totalerg.chiffre3.Text = chiffre1g
                            totalerg.chiffre4.Text = chiffre3d
                        End If
                        totalerg.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the same chiffre4h and chiffre1b pairing as the other cases.
                If trh2 = 1 Then
                    If operation = 1 Then
                        totalerg.chiffre5.Text = chiffre4h
                        totalerg.chiffre6.Text = chiffre1b
                        totalerg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            totalerg.chiffre5.Text = chiffre4h
                            totalerg.chiffre6.Text = chiffre1b
                        Else
                            totalerg.chiffre5.Text = chiffre1b
                            totalerg.chiffre6.Text = chiffre4h
                        End If
                        totalerg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            totalerg.chiffre5.Text = chiffre4h
                            totalerg.chiffre6.Text = chiffre1b
                        Else
                            totalerg.chiffre5.Text = chiffre1b
                            totalerg.chiffre6.Text = chiffre4h
                        End If
                        totalerg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            totalerg.chiffre5.Text = chiffre4h
                            totalerg.chiffre6.Text = chiffre1b
                        Else
                            totalerg.chiffre5.Text = chiffre1b
                            totalerg.chiffre6.Text = chiffre4h
                        End If
                        totalerg.signe3.Text = ":"
                    End If
                End If
                ' Missing contacts are blanked with "/" and their result boxes disabled, exactly
                ' as in the first form.
                If trd2 = 0 Then
                    totalerg.chiffre3.Text = "/"
                    totalerg.chiffre4.Text = "/"
                    totalerg.resultat2.Text = "/"
                    totalerg.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    totalerg.chiffre5.Text = "/"
                    totalerg.chiffre6.Text = "/"
                    totalerg.resultat3.Text = "/"
                    totalerg.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    totalerg.total.Text = "/"
                    totalerg.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    totalerg.m1.Text = nombrechiffre & " x"
                    totalerg.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        totalerg.m3.Text = nombrechiffre & " x"
                        totalerg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        totalerg.m5.Text = nombrechiffre & " x"
                        totalerg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        'verifie le triangle du bas sans rien devant
        If trg1 = 0 And trg2 = 0 Then
            ' Below case, tried only when neither side accepted the drop. The piece must land
            ' about 53 pixels above a placed piece, and only that piece's h-side codes 3 or 4
            ' accept it.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" : couleur_triangle()
                                ' Example: ctrl.Top = 300 and a drop at Top 250 give 250 - 300 +
                                ' 53 = 3, and a Left offset of -4 also passes. The snap then puts
                                ' the piece at exactly Top 247 and the same Left.
                                If triangle58_3.Top - ctrl.Top + 53 <= 10 And triangle58_3.Top - ctrl.Top + 53 >= -10 And triangle58_3.Left - ctrl.Left <= 10 And triangle58_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" : chiffrage()
                                        chiffre2h = chiffreh
                                        triangle58_3.Top = ctrl.Top - 53
                                        triangle58_3.Left = ctrl.Left
                                        triangle58_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping above, a placed piece exactly 30 pixels to the left is read on its d
            ' side, accepting codes 2 or 4, and its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                                    If triangle58_3.Left - 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed piece exactly 30 pixels to the right is read on its g side, accepting codes
            ' 1 to 4. It stores chiffre3g but sets the same trd3 flag as the left contact.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" : couleur_triangle()
                                    If triangle58_3.Left + 30 = ctrl3.Left And triangle58_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" : chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check also runs for every release that reached this block. Any exact
            ' overlap sends the piece home, re-enabled, and ends the handler.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle58_3" Then
                                    triangle58_3.Enabled = True
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    triangle58_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the lower piece's h number, chiffre2h, with this piece's b
            ' number. Row 2, when trd3 is set, shows chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim totalerh As New calculseul
                totalerh.Show()
                If operation = 1 Then
                    totalerh.chiffre1.Text = chiffre2h
                    totalerh.chiffre2.Text = chiffre1b
                    totalerh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        totalerh.chiffre1.Text = chiffre2h
                        totalerh.chiffre2.Text = chiffre1b
                    Else
                        totalerh.chiffre1.Text = chiffre1b
                        totalerh.chiffre2.Text = chiffre2h
                    End If
                    totalerh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        totalerh.chiffre1.Text = chiffre2h
                        totalerh.chiffre2.Text = chiffre1b
                    Else
                        totalerh.chiffre1.Text = chiffre1b
                        totalerh.chiffre2.Text = chiffre2h
                    End If
                    totalerh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        totalerh.chiffre1.Text = chiffre2h
                        totalerh.chiffre2.Text = chiffre1b
                    Else
                        totalerh.chiffre1.Text = chiffre1b
                        totalerh.chiffre2.Text = chiffre2h
                    End If
                    totalerh.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        totalerh.chiffre3.Text = chiffre3d
                        totalerh.chiffre4.Text = chiffre1g
                        totalerh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            totalerh.chiffre3.Text = chiffre3d
                            totalerh.chiffre4.Text = chiffre1g
                        Else
                            totalerh.chiffre3.Text = chiffre1g
                            totalerh.chiffre4.Text = chiffre3d
                        End If
                        totalerh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            totalerh.chiffre3.Text = chiffre3d
                            totalerh.chiffre4.Text = chiffre1g
                        Else
                            totalerh.chiffre3.Text = chiffre1g
                            totalerh.chiffre4.Text = chiffre3d
                        End If
                        totalerh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            totalerh.chiffre3.Text = chiffre3d
                            totalerh.chiffre4.Text = chiffre1g
                        Else
                            totalerh.chiffre3.Text = chiffre1g
                            totalerh.chiffre4.Text = chiffre3d
                        End If
                        totalerh.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        totalerh.chiffre5.Text = chiffre4h
                        totalerh.chiffre6.Text = chiffre1b
                        totalerh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            totalerh.chiffre5.Text = chiffre4h
                            totalerh.chiffre6.Text = chiffre1b
                        Else
                            totalerh.chiffre5.Text = chiffre1b
                            totalerh.chiffre6.Text = chiffre4h
                        End If
                        totalerh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            totalerh.chiffre5.Text = chiffre4h
                            totalerh.chiffre6.Text = chiffre1b
                        Else
                            totalerh.chiffre5.Text = chiffre1b
                            totalerh.chiffre6.Text = chiffre4h
                        End If
                        totalerh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            totalerh.chiffre5.Text = chiffre4h
                            totalerh.chiffre6.Text = chiffre1b
                        Else
                            totalerh.chiffre5.Text = chiffre1b
                            totalerh.chiffre6.Text = chiffre4h
                        End If
                        totalerh.signe3.Text = ":"
                    End If
                End If
                ' Rows without a recorded contact are blanked with "/" and disabled, and the total
                ' is blanked too when both are missing.
                If trd3 = 0 Then
                    totalerh.chiffre3.Text = "/"
                    totalerh.chiffre4.Text = "/"
                    totalerh.resultat2.Text = "/"
                    totalerh.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    totalerh.chiffre5.Text = "/"
                    totalerh.chiffre6.Text = "/"
                    totalerh.resultat3.Text = "/"
                    totalerh.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    totalerh.total.Text = "/"
                    totalerh.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    totalerh.m1.Text = nombrechiffre & " x"
                    totalerh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        totalerh.m3.Text = nombrechiffre & " x"
                        totalerh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        totalerh.m5.Text = nombrechiffre & " x"
                        totalerh.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Each release is counted at most once, because the three cases exclude one another
        ' through their trg1 and trg2 gates.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' This is reached only when no case snapped and no rejection exited early. A drop away
        ' from every placed piece therefore always returns the piece to triangle58_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_3.Top = triangle58_2.Top
            triangle58_3.Left = triangle58_2.Left
        End If

    End Sub

End Class
