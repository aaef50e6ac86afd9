' Handles the mouse release of the draggable piece triangle58_2 on the jeua4 form. It tries to
' attach the piece to a triangle already placed in Panel1 (a disabled control) and, when the edge
' colours agree, opens a calculseul form with arithmetic exercises built from the digits on the
' touching edges. Three attachments are tried in a fixed order: to the right of a placed piece, to
' its left, then under it. Each later attempt runs only when the earlier ones did not snap. Each
' attempt sets couleur1 or chiffre, then calls couleur_triangle or chiffrage and reads couleur or
' the chiffre* fields. The outcome is kept in form-level flags and digits. A colour mismatch, or
' an exact overlap with a placed even-indexed piece, sends the piece back to triangle58_1's
' position and ends the handler.
Imports System.Media
Imports System.IO     '---> nécessaire pour lire/écrire les  
Imports System.Text    '---> enregistrements sur le disque dur  
Imports System.Security.Cryptography
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release over triangle58_2. e.button 2 ends right after the swap; every other
    ''' button value, not only 1, goes on to the snapping logic.
    ''' </summary>
    Private Sub triangle58_2_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle58_2.MouseUpEvent
        ' A right click swaps in triangle58_3 in front of the other controls. The placement checks
        ' below do not run for this release.
        If e.button = 2 Then ' fait apparaître l all clear holder en cliquant sur le bouton droit de la souris
            triangle58_2.Visible = False
            triangle58_3.Visible = True
            triangle58_3.BringToFront()
            ' Leaving here means a right click never moves, snaps, counts or opens a calculator
            ' for this piece.
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears the form-level _mouseDown flag; the placement logic below
            ' still runs for any other non-right button.
            _mouseDown = False
        End If
        'ici je rajoute du lourd--------------------------------------------------------------------------------------------
        trg1 = 0
        ' All nine flags start at 0 on each release. The groups 1, 2 and 3 belong to the right,
        ' left and under attempts, and in each group g, d and h mark the first contact, the second
        ' neighbour and the third neighbour. Everything after this, including the counter at the
        ' end, decides only from these flags, so a value left over from an earlier release would
        ' wrongly open a calculator.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed digits carried by this piece on its g, d and h edges. Each exercise pairs one
        ' neighbour digit with one of these. For example, snapping to the right pairs the
        ' neighbour's chiffre2d with chiffre1g = 1.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1h = 1
        ' Walks the names triangle1_1 to triangle61_5 with an odd second index (1, 3, 5), 61 × 3 =
        ' 183 names. For each name it scans all of Panel1.Controls, so names with no matching
        ' control simply produce no match.
        For a = 1 To 3 * 20 + 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control is a candidate only when it is disabled, which is how placed
                        ' pieces are marked here (this piece disables itself when it snaps). The
                        ' piece must also be higher than one triangle1_1 height above socle1's
                        ' top, so a release close to the base never snaps on this path.
                        If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_3 yields "coul7_3d". couleur_triangle is called with
                            ' couleur1 set and couleur is read just after, so these three steps
                            ' must stay in this order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance box of ±10 px around the spot 30 px right of the placed
                            ' control at the same Top. For example, a control at Left 100, Top 200
                            ' accepts the piece at Left 120–140 and Top 190–210.
                            If triangle58_2.Top - ctrl.Top <= 10 And triangle58_2.Top - (ctrl.Top) >= -10 _
                                And triangle58_2.Left - (ctrl.Left + 30) <= 10 And triangle58_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the neighbour's d edge only colour codes 2 and 4 accept this
                                ' piece; a different code inside the box rejects the whole move.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre naming the same edge, and
                                    ' its digit is read from chiffred and kept in chiffre2d for
                                    ' row 1 of the calculator.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact offset (same Top, Left + 30)
                                    ' because the next two scans compare positions with strict
                                    ' equality. Disabling it marks it as placed for the scans made
                                    ' by other pieces.
                                    triangle58_2.Top = ctrl.Top
                                    triangle58_2.Left = ctrl.Left + 30
                                    triangle58_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece to triangle58_1's position
                                    ' and leaves at once. No later attempt runs, no calculator
                                    ' opens and compteurtriangle is not increased.
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for the right attachment is a placed control exactly 30 px further
        ' right at the same Top, checked on its g edge. There is no tolerance and no height gate
        ' here, so it relies on the exact coordinates set by the snap above.
        If trg1 = 1 Then
            For c = 1 To 3 * 20 + 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only disabled (placed) controls are considered, as in the first
                            ' scan.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle58_2.Left + 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept on a g edge, the counterpart of 2 and 4
                                    ' on a d edge; the digit lands in chiffre3g for row 2.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Besides moving the piece back, this path sets Enabled to
                                        ' True again, undoing the snap's disable so the piece can
                                        ' be dragged anew.
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        triangle58_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour is a placed control exactly 53 px above with the same Left, checked on
        ' its b edge. Any code from 1 to 4 is accepted, and the digit goes to chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 3 * 20 + 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle58_2.Top - 53 = ctrl3.Top And triangle58_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A code outside 1–4 on that b edge rejects the whole
                                        ' placement the same way as the other mismatches.
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        triangle58_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'je fais la meme chose pour déplacer les parties de la 58 sur la gauche
        For h = 1 To 3 * 20 + 1
            ' Overlap guard over even second indices (2, 4, 6). If a placed control sits at
            ' exactly this piece's Top and Left, the move is undone. The name test is needed
            ' because triangle58_2 itself is in this range (h = 58, i = 2) and is disabled after a
            ' snap, so it would always match itself. The guard runs whether or not a snap
            ' happened.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                triangle58_2.Enabled = True
                                triangle58_2.Top = triangle58_1.Top
                                triangle58_2.Left = triangle58_1.Left
                                triangle58_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then ' là si c'est le pion de droite que je déplace
            ' A new calculseul window is created and shown for each successful right attachment.
            ' Its boxes are filled after Show, while it is already on screen.
            Dim calcul As New calculseul
            calcul.Show()
            ' ...met le chiffre 1 dans la case opération 1 ...et ainsi de suite
            'trh_deplacer 3 fois sans toucher à la 58
            If operation = 1 Then
                ' Row 1 pairs the left neighbour's d digit with this piece's g digit. operation
                ' picks the exercise: 1 adds in placement order, 2 and 4 put the larger value
                ' first, and 3 uses a random order. A value outside 1–4 leaves row 1 blank.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Writing the larger digit first keeps the difference from going below zero. For
                ' example, chiffre2d = 5 gives "5 - 1" and chiffre2d = 0 gives "1 - 0". On a tie
                ' the else branch runs with equal numbers.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal odds. The draw only decides which factor is written first, and
                ' Randomize reseeds from the system timer before it.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so 8 and 1 are shown as
                ' "8 : 1".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the second neighbour matched. Its g digit chiffre3g is
            ' paired with this piece's d digit chiffre1d = 8, with the same per-operation ordering
            ' as row 1.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the upper neighbour's b digit chiffre4b with this piece's h digit
            ' chiffre1h = 1.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no matching neighbour shows "/" in both operands and in its result. Its
            ' result box is disabled so no answer can be typed there.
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
            ' When only row 1 exists, the total box is disabled too, leaving a single exercise on
            ' the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, the m labels of each filled row get nombrechiffre followed
            ' by " x". For example, nombrechiffre = 3 gives "3 x". Labels for missing rows keep
            ' whatever calculseul starts with.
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
        '-------------------------------------------------------------------------------------------------------------------------
        'lourd ici pour le pls de gauche

        If trg1 = 0 Then
            ' Left attachment, tried only when the right one did not snap. It scans the same
            ' odd-indexed placed controls, but the target spot is 30 px left of the control and
            ' the control's g edge is the one checked.
            For a = 1 To 3 * 20 + 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height gate as the right attempt; below it this attempt
                            ' cannot snap either.
                            If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Tolerance box of ±10 px around (ctrl.Left - 30, ctrl.Top). For
                                ' example, a control at Left 100, Top 200 accepts Left 60–80 and
                                ' Top 190–210, then snaps to Left 70.
                                If triangle58_2.Top - ctrl.Top <= 10 And triangle58_2.Top - (ctrl.Top) >= -10 _
                                    And triangle58_2.Left - (ctrl.Left - 30) <= 10 And triangle58_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only codes 3 or 4 on the neighbour's g edge accept; any
                                    ' other code in the box sends the piece back and ends the
                                    ' handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_2.Top = ctrl.Top
                                        triangle58_2.Left = ctrl.Left - 30
                                        triangle58_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler. The other paths leave it at whatever
                                        ' value it already had.
                                        gauche = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour on the left path is a placed control exactly 30 px further left at
            ' the same Top, checked on its d edge with codes 2 or 4. Its digit goes into
            ' chiffre3d, a field the under attempt also writes.
            If trg2 = 1 Then
                For c = 1 To 3 * 20 + 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                ' Strict position equality again, so this depends on the snap
                                ' having set Left to ctrl.Left - 30 exactly.
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_2.Left - 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour on the left path follows the same rule as on the right path (53 px
            ' above, b edge, codes 1–4) and writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 3 * 20 + 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle58_2.Top - 53 = ctrl3.Top And triangle58_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'je fais la meme chose pour déplacer les parties de la 58 sur la gauche
            For h = 1 To 3 * 20 + 1
                ' The same even-index overlap guard as on the right path. It runs even when the
                ' left attempt did not snap, so an unsnapped piece resting exactly on a placed
                ' piece is also sent back.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                    triangle58_2.Enabled = True
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left
                                    triangle58_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then ' là si c'est le pion de gauche que je déplace
                ' Left path calculator rows: chiffre2g with this piece's d digit (8), chiffre3d
                ' with its g digit (1), and chiffre4b with its h digit (1). The operation rules
                ' match the right path.
                Dim calcul As New calculseul
                calcul.Show()
                ' ...met le chiffre 1 dans la case opération 1 ...et ainsi de suite
                'trh_deplacer 3 fois sans toucher à la 58
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For operations 2 and 4 the larger of chiffre2g and chiffre1d is written
                    ' first. For example, chiffre2g = 3 against 8 gives "8 - 3".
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
                    ' Yields 1 or 2 as above, choosing which factor of the product appears first.
                    mul = Int(2 * Rnd() + 1)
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
                ' Row 2 appears only when a d-edge neighbour was found 30 px further left; its
                ' digit is paired with chiffre1g.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 appears only when the b-edge neighbour above matched; it is built exactly
                ' as on the right path.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows are blanked with "/" and their result boxes disabled, and the total
                ' is disabled when only row 1 remains.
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
                ' The nombrechiffre prefix follows the same rule as on the right path, using the
                ' left path's trd2 and trh2 flags.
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
        'lourd ici pour le pls de mileu
        If trg1 = 0 And trg2 = 0 Then
            ' Attachment under a placed piece, tried only when neither side snapped. The target is
            ' 53 px below an odd-indexed placed control at the same Left, and that control's b
            ' edge must carry a code from 1 to 4.
            For a = 1 To 3 * 20 + 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a control at Top 200, Left 100 accepts the piece at
                                ' Top 243–263 and Left 90–110. The piece then snaps to Top 253,
                                ' Left 100.
                                If triangle58_2.Top - (ctrl.Top + 53) <= 10 And triangle58_2.Top - (ctrl.Top + 53) >= -10 _
                                    And triangle58_2.Left - ctrl.Left <= 10 And triangle58_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb ' nombre  2
                                        triangle58_2.Top = ctrl.Top + 53
                                        triangle58_2.Left = ctrl.Left
                                        triangle58_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbours of the hanging piece use exact positions. A d edge exactly 30 px to its
            ' left (codes 2 or 4) fills chiffre3d, and the next scan looks for a g edge exactly 30
            ' px to its right.
            If trg3 = 1 Then
                For c = 1 To 3 * 20 + 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_2.Left - 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour is checked on its g edge with codes 3 or 4. Its digit goes
            ' to chiffre4g, not chiffre4b, so row 3 here uses a different field than on the two
            ' side paths.
            If trg3 = 1 Then
                For f = 1 To 3 * 20 + 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle58_2.Left + 30 = ctrl3.Left And triangle58_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg ' chiiffre 4bis
                                            trh3 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'je fais la meme chose pour déplacer les parties de la 58 sur la gauche
            For h = 1 To 3 * 20 + 1
                ' The same overlap guard again; it also runs when this last attempt did not snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then
                                    triangle58_2.Enabled = True
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left
                                    triangle58_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' Under-path rows are: chiffre2b with this piece's h digit (1), chiffre3d with its
                ' g digit (1), and chiffre4g with its d digit (8). Each uses the same operation
                ' rules as the other paths.
                Dim calcul As New calculseul
                calcul.Show()
                'et ici je remplis 
                If operation = 1 Then ' ...met le chiffre 1 dans la case opération 1 ...et ainsi de suite
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction. For example, chiffre2b = 6 against chiffre1h =
                    ' 1 gives "6 - 1".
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 on this path comes from the right-hand g-edge neighbour, so its pair is
                ' chiffre4g and chiffre1d rather than chiffre4b and chiffre1h.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Blanking and disabling follow the same rules as on the other paths, driven by
                ' trd3 and trh3.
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
                ' The prefix rule matches the other paths, applied to rows 2 and 3 only when trd3
                ' or trh3 is set.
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
        ' No attempt snapped, including every release at or below the height gate, so the piece
        ' returns to triangle58_1's position. It is not disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_2.Top = triangle58_1.Top
            triangle58_2.Left = triangle58_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows it in compteur, whether
        ' or not any neighbour rows matched. A rejected placement leaves earlier through Exit Sub
        ' and never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
