' Handles the release of the draggable piece triangle59_5 on Panel1: it tries to lock the piece
' against a piece already placed, then opens a calculseul form with sums built from the digits on
' the touching edges. Three attachment modes are tried in turn: right of a placed piece, left of
' it, then above it. Each mode snaps within 10 pixels, checks further neighbours at fixed 30 and
' 53 pixel steps, and rejects overlaps. The shared fields couleur1 and chiffre are set before
' calling couleur_triangle and chiffrage, and couleur, chiffred, chiffreg and chiffreh are read
' after. Rejected or unmatched drops return the piece to triangle59_2's position.
Imports System.Timers
Imports Microsoft.Win32
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    'fleche rouge haut déplacement triangle 59

    Private Sub triangle59_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_5.MouseUpEvent
        ' There is one form variable per attachment mode, and only the one for the mode that
        ' snapped is created, so at most one calculseul form opens per release.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' With this ActiveX control, button 2 is the right button and 1 is the left. A right
        ' release swaps this piece for triangle59_6 and brings that one to the front. The placement
        ' checks below do not run for triangle59_5 after a right release.
        If e.button = 2 Then
            triangle59_5.Visible = False
            triangle59_6.Visible = True
            triangle59_6.BringToFront()
            ' Leaving here keeps the piece where it was released, and keeps the shared flags and
            ' digits from the previous drop, because they are only cleared further down.
            Exit Sub
        End If
        ' _mouseDown is cleared only for a left release; a release with any other button number
        ' except 2 still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are shared variables, not locals, so they are cleared on every release.
        ' trg1, trg2 and trg3 mark which attachment mode snapped, and the matching trd and trh
        ' flags mark whether a side neighbour or a piece below was also found for that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the digits carried on this piece's own edges: 3 on the left, 9 on the right
        ' and 1 on the bottom. Each is paired below with the digit on the touching edge of a
        ' neighbour, so changing them changes every sum shown for this piece.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 1

        ' Right attach: this builds every name triangleN_M with N from 1 to 61 and M in 2, 4 and
        ' 6, so only even-suffixed pieces are candidates here. Names that no control carries are
        ' simply never matched.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) & "_" + CStr(b)
                ' The whole panel is walked once per generated name, so each scan of even names
                ' makes 61 × 3 = 183 passes over Panel1.Controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. Only pieces whose Top is
                        ' strictly above socle1.Top minus one piece height can take a new piece
                        ' this way; the neighbour scans further down apply no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", and
                            ' length 12 just takes the rest. For example, triangle12_4 gives 12_4,
                            ' so couleur1 becomes coul12_4d, naming that piece's right edge for
                            ' couleur_triangle. The code below reads the answer from couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap window is 10 pixels each way around a spot 30 pixels to the
                            ' right of the placed piece. Example: a placed piece at Top 100, Left
                            ' 210 and a drop at Top 108, Left 245 give differences 8 and 245 - 240
                            ' = 5. Both are inside the window, so the piece snaps to Top 100, Left
                            ' 240.
                            If triangle59_5.Top - ctrl.Top <= 10 And triangle59_5.Top - ctrl.Top >= -10 And triangle59_5.Left - (ctrl.Left + 30) <= 10 And triangle59_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only a right edge coded 3 or 4 accepts a neighbour. Any other
                                ' code rejects the drop at once, before any calculation form is
                                ' made.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the edge name from chiffre, and its digit is
                                    ' read back from chiffred. That digit is kept in chiffre2d for
                                    ' the first row of the calculation form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_5.Top = ctrl.Top
                                    triangle59_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The overlap scan
                                    ' further down excludes this piece by name, so it cannot
                                    ' reject itself.
                                    triangle59_5.Enabled = False
                                    ' The scan does not stop at the first match, so a later placed
                                    ' piece whose spot also falls inside the window can still move
                                    ' the piece or reject the drop.
                                    trg1 = 1
                                Else
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, a second neighbour is looked for exactly 30 pixels further right on the
        ' same row. Its left edge (suffix g) must be coded 2 or 4; otherwise the drop is undone
        ' and Enabled goes back to True, so the piece no longer counts as placed.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) & "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle59_5.Left + 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is paired with this piece's right digit
                                        ' chiffre1d in the second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        triangle59_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' A piece below must sit exactly 53 pixels lower at the same Left. Any code from 1 to 4 on
        ' its top edge (suffix h) accepts it; any other value undoes the drop.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) & "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle59_5.Top + 53 = ctrl3.Top And triangle59_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is paired with this piece's bottom digit
                                        ' chiffre1b in the third row of the form.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        triangle59_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap check over the odd-suffixed names 1, 3 and 5: if a placed one sits at exactly
        ' the same Top and Left, the drop is undone. This check runs whether or not the right
        ' attach snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) & "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> ("triangle59_5") Then
                                triangle59_5.Enabled = True
                                triangle59_5.Top = triangle59_2.Top
                                triangle59_5.Left = triangle59_2.Left
                                triangle59_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This builds the form for the right attach. The first row always pairs the placed piece's
        ' right digit chiffre2d with this piece's left digit chiffre1g; the second and third rows
        ' are filled only when trd1 or trh1 was set.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            ' operation selects the sign written: 1 gives +, 2 gives -, 3 gives x and 4 gives :.
            ' For - and : the operand that compares greater goes first, so with chiffre2d 7 and
            ' chiffre1g 3 the row reads 7 - 3. Any other value writes no digits or sign for the
            ' row.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is always 1 or 2. Rnd lies from 0 up to but not including 1,
                ' so 0.73 gives 2.46, which truncates to 2. Randomize reseeds from the system
                ' timer before each draw, and the result only picks the operand order for
                ' multiplication.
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
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' The second row pairs the far neighbour's left digit with this piece's right digit 9.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order is drawn again for this row, independently of the first
                    ' row's draw.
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
            ' The third row pairs the top digit of the piece below with this piece's bottom digit
            ' 1. For example, a chiffre4h of 5 under subtraction reads 5 - 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows / in both digits and in its result, and its result
            ' field is disabled. When neither extra row exists, the total field is disabled too,
            ' so only the first row can be answered.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row is set to
            ' nombrechiffre followed by " x", e.g. "2 x". The labels of rows blanked with / are
            ' not touched.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = CStr(nombrechiffre) + " x"
                calcul1.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = CStr(nombrechiffre) + " x"
                    calcul1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = CStr(nombrechiffre) + " x"
                    calcul1.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If


        ' Left attach is tried only when no placed piece's right-side spot was within the window,
        ' because every rejection above has already exited. Here the spot is 30 pixels left of the
        ' placed piece, whose left edge (suffix g) must be coded 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) & "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: a placed piece at Top 100, Left 210 puts the spot at
                                ' Left 180. A drop at Top 95, Left 172 gives differences -5 and
                                ' -8, so the piece snaps to Top 100, Left 180.
                                If triangle59_5.Top - ctrl.Top <= 10 And triangle59_5.Top - ctrl.Top >= -10 And triangle59_5.Left - (ctrl.Left - 30) <= 10 And triangle59_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_5.Top = ctrl.Top
                                        triangle59_5.Left = ctrl.Left - 30
                                        triangle59_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-attach path.
                                        gauche = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The further neighbour must sit exactly 30 pixels further left on the same row, with
            ' its right edge (suffix d) coded 3 or 4. Its digit goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) & "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle59_5.Left - 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same check for a piece exactly 53 pixels below as in the right attach,
            ' filling chiffre4h and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) & "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle59_5.Top + 53 = ctrl3.Top And triangle59_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This is the same overlap check against placed odd-suffixed pieces, run after the
            ' left attach and its neighbour checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) & "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> ("triangle59_5") Then
                                    triangle59_5.Enabled = True
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    triangle59_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the placed piece's left digit chiffre2g with this piece's right
            ' digit 9. For example, a chiffre2g of 4 under subtraction gives 9 - 4, because the
            ' greater operand goes first.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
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

                ' The second row pairs the further neighbour's right digit chiffre3d with this
                ' piece's left digit 3.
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
                        ' A separate random draw orders this row's factors, so the rows of one
                        ' form may show different orders.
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
                ' The third row pairs chiffre4h from the piece below with this piece's bottom
                ' digit 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' This blanks the missing rows of this form and disables their results, as in the
                ' right-attach case.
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
                ' The prefix rule is the same as in the right-attach case, applied to the rows
                ' this form actually filled.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = CStr(nombrechiffre) + " x"
                    calcul2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) + " x"
                        calcul2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) + " x"
                        calcul2.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If
     
        ' Upper attach is the last mode, tried only when neither side attach snapped. The drop
        ' must land within 10 pixels of the spot 53 pixels above a placed piece, whose top edge
        ' (suffix h) may carry any code from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) & "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' triangle59_5.Top - ctrl.Top + 53 is zero when Top equals
                                ' ctrl.Top - 53. Example: a placed piece at Top 200, Left 150 and
                                ' a drop at Top 150, Left 155 give 3 and 5, so the piece snaps to
                                ' Top 147, Left 150.
                                If triangle59_5.Top - ctrl.Top + 53 <= 10 And triangle59_5.Top - ctrl.Top + 53 >= -10 And triangle59_5.Left - ctrl.Left <= 10 And triangle59_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle59_5.Top = ctrl.Top - 53
                                        triangle59_5.Left = ctrl.Left
                                        triangle59_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_5.Top = triangle59_2.Top
                                        triangle59_5.Left = triangle59_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A neighbour exactly 30 pixels to the left on the new row, with its right edge coded
            ' 3 or 4, fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) & "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle59_5.Left - 30 = ctrl2.Left And triangle59_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 pixels to the right, with its left edge coded 2 or 4, also
            ' sets trd3 and stores its digit in chiffre3g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) & "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle59_5.Left + 30 = ctrl3.Left And triangle59_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle59_5.Top = triangle59_2.Top
                                            triangle59_5.Left = triangle59_2.Left
                                            triangle59_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This is the same overlap check, run after the upper attach and its side checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) & "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_5.Top = ctrl4.Top And triangle59_5.Left = ctrl4.Left And ctrl4.Name <> ("triangle59_5") Then
                                    triangle59_5.Enabled = True
                                    triangle59_5.Top = triangle59_2.Top
                                    triangle59_5.Left = triangle59_2.Left
                                    triangle59_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the lower piece's top digit chiffre2h with this piece's bottom
            ' digit 1. For example, a chiffre2h of 6 gives 6 - 1 or 6 : 1, since the greater
            ' operand goes first.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' When trd3 is set, the second row is written from chiffre3d and this piece's left
                ' digit 3.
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
                        ' This row gets its own random operand order, drawn the same way as the
                        ' first row's.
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' This blanks the unfilled rows and disables their results; the total is disabled
                ' only when both extra rows are blank.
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
                ' The prefix labels follow the same rule as the other two forms.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = CStr(nombrechiffre) + " x"
                    calcul3.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = CStr(nombrechiffre) + " x"
                        calcul3.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = CStr(nombrechiffre) + " x"
                        calcul3.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If
        ' Each release that snaps in any mode adds one to compteurtriangle, and the new count is
        ' shown in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no mode snapped, the piece goes back to triangle59_2's position, and
        ' compteurtriangle is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_5.Top = triangle59_2.Top
            triangle59_5.Left = triangle59_2.Left
        End If
    End Sub
End Class
