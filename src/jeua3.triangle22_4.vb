' Handles the release of the draggable piece triangle22_4 on Panel1. On release, the handler tries
' to snap the piece against a disabled odd-suffix triangle and checks the colour keys of that
' neighbour and of up to two more neighbours. On success it opens a calculseul window filled with
' up to three operand rows. Three placement passes run in a fixed order: the piece to the right of
' a neighbour, then to its left, then 53 pixels below one. Each later pass runs only when no
' earlier pass snapped. The code always sets couleur1 just before calling couleur_triangle and
' reads couleur right after, and sets chiffre before chiffrage and then reads chiffred, chiffreg
' or chiffreb, so these shared fields must be set in that order.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on triangle22_4. e.button 2 takes the right-click branch and
    ''' e.button 1 is the left button; any other button value still runs all placement passes below,
    ''' but leaves _mouseDown unchanged.
    ''' </summary>
    Private Sub triangle22_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_4.MouseUpEvent
        ' A right click hides this piece and shows triangle22_5 on top. The placement checks below
        ' do not run for this piece.
        If e.button = 2 Then 'clic droit affiche l'autre triangle
            triangle22_4.Visible = False
            triangle22_5.Visible = True
            triangle22_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. The clear happens before the placement checks, so
        ' every early exit below still leaves it cleared.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep their values between events.
        ' Clearing them here makes each pass start unmatched. trg1, trg2 and trg3 record that pass
        ' 1, 2 or 3 snapped the piece; trd and trh record that the second or third neighbour of
        ' that pass was accepted and its row should be filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece, set again on every release. Each is paired with a
        ' neighbour's number in the calculation window: chiffre1g always with a d-side number,
        ' chiffre1d with a g-side number and chiffre1h with a b-side number, whichever pass
        ' produced them.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 6
        ' Pass 1 builds each name triangleA_B for A from 1 to 61 and odd B (1, 3, 5), which is 183
        ' names. It scans every control in Panel1 for each name, so a name without a matching
        ' control is simply skipped.
        For a = 1 To 61 ' à partir de ici vérifie les triangles à gauche
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, since Enabled = 0 tests False. The piece's
                        ' Top must also be above socle1's Top minus triangle1_1's height, so a
                        ' piece dropped lower than that never snaps in this pass.
                        If ctrl.Enabled = 0 And triangle22_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' for triangle5_3 couleur1 becomes "coul5_3d". couleur_triangle is
                            ' called right after, and couleur is tested once the piece is found
                            ' within range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece's Top must be within 10 pixels of the control's Top, and
                            ' its Left within 10 pixels of the control's Left plus 30. Example: a
                            ' control at Left 100, Top 200 and the piece at Left 135, Top 195 give
                            ' 135 - 130 = 5 and 195 - 200 = -5. The piece then snaps to exactly
                            ' Left 130, Top 200.
                            If triangle22_4.Top - ctrl.Top <= 10 And triangle22_4.Top - ctrl.Top >= -10 And triangle22_4.Left - (ctrl.Left + 30) <= 10 And triangle22_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts this neighbour. Any other value,
                                ' once the piece is in range, sends the piece back to
                                ' triangle22_1's spot and ends the handler, so no window opens and
                                ' the counter is unchanged.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre receives the same key as couleur1, and the
                                    ' neighbour's number is then taken from chiffred into
                                    ' chiffre2d, the first operand of row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle22_4.Top = ctrl.Top
                                    triangle22_4.Left = ctrl.Left + 30
                                    ' The loop does not stop after a snap, so later controls are
                                    ' compared against the new, snapped position. A later match
                                    ' can snap the piece again, and the last match sets chiffre2d.
                                    ' The neighbour checks below compare against this final
                                    ' position.
                                    triangle22_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Runs only after pass 1 snapped. The test here is exact equality, so it relies on the
        ' piece's snapped coordinates rather than a tolerance.
        If trg1 = 1 Then
            For c = 1 To 61 ' à partir de ici vérifie les triangles à droite de l'opération
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' Same 183-name scan as pass 1, this time looking for a neighbour on the other
                    ' side of the piece.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                ' The right neighbour's g-side key, built the same way as above,
                                ' for example "coul5_3g" for triangle5_3.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels to the right (its Left
                                ' equals the piece's Left plus 30) at the same Top.
                                If triangle22_4.Left + 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then
                                    ' couleur 2 or 4 accepts it. Its number is read from chiffreg
                                    ' into chiffre3g, which fills row two, and trd1 marks that row
                                    ' as used.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap above had disabled the piece, so a rejected
                                        ' neighbour re-enables it while returning it to
                                        ' triangle22_1's spot. trg1 stays 1, but the Exit Sub
                                        ' means no window opens.
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        triangle22_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Runs only after pass 1 snapped. It looks for a third neighbour above the piece.
        If trg1 = 1 Then
            For f = 1 To 61 ' à partir de ici vérifie les triangles en dessous
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The neighbour must share the piece's Left and have a Top exactly
                                ' 53 less, i.e. 53 pixels higher on screen. Example: a piece
                                ' snapped to Top 200 needs a control at Top 147.
                                If triangle22_4.Top - 53 = ctrl3.Top And triangle22_4.Left = ctrl3.Left Then
                                    ' couleur 1 or 4 accepts the b-side key. The number goes
                                    ' through chiffreb into chiffre4b for row three, and trh1
                                    ' marks that row as used.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A rejected upper neighbour undoes the snap in the same
                                        ' way as a rejected right neighbour: the piece is moved
                                        ' back, re-enabled and the handler ends.
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        triangle22_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' ici rend enabled true la dernière case du centre
        For h = 1 To 61
            ' Even suffixes (2, 4, 6) are scanned here, and the scan runs even if pass 1 did not
            ' snap. If any disabled one other than the piece itself sits exactly on the piece's
            ' Top and Left, the spot counts as taken. The piece is then sent back and re-enabled,
            ' and the handler ends before any window opens, discarding the neighbour results found
            ' above.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' triangle22_4 has an even suffix and is disabled once snapped, so
                            ' without the name test it would always match its own position and
                            ' every snap would be undone.
                            If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle22_4" Then
                                triangle22_4.Enabled = True
                                triangle22_4.Top = triangle22_1.Top
                                triangle22_4.Left = triangle22_1.Left
                                ' Enabled is set to True both before and after the move, so the
                                ' piece ends enabled at triangle22_1's position whichever way it
                                ' got here.
                                triangle22_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' Each successful release creates a new calculseul window, and Show opens it without
            ' blocking, so the handler fills its fields after it is visible. chiffre1, chiffre2
            ' and signe1 form row one; chiffre3, chiffre4 and signe2 row two; chiffre5, chiffre6
            ' and signe3 row three.
            Dim calculseul As New calculseul ' ouvre la fenêtre calcul seulement pour poser le calcul (triangle de gauche)
            calculseul.Show()
            ' operation picks the sign for all rows. With a value outside 1 to 4, none of these
            ' branches runs and the row keeps the window's initial text.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger operand goes first: chiffre2d = 7 with chiffre1g = 2 shows 7
                ' - 2. On a tie the Else branch runs, which gives the same display.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For "x" the operand order is therefore a random choice between the two.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction: 6 and 2 show 6 : 2,
                ' never 2 : 6.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row two is filled only when the right neighbour was accepted. It pairs chiffre3g
            ' with this piece's chiffre1d under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only when the upper neighbour was accepted. It pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If

            End If
            ' An unused row shows "/" in its operands and its result box, and that result box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing. A single accepted extra
            ' neighbour leaves total enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand gets a label of nombrechiffre followed
            ' by " x". Row one always gets its labels; rows two and three get them only when their
            ' neighbour was accepted.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' ici on refait tout pareil pour les autres, à partir de la
        If trg1 = 0 Then
            ' Pass 2 runs only when pass 1 did not snap. The piece is tried 30 pixels to the left
            ' of a disabled odd-suffix control, using that control's g-side key.
            For a = 1 To 61 ' à partir de ici vérifie les triangles à gauche
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle22_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same plus-or-minus 10 pixel window, now centred on the control's
                                ' Left minus 30. Example: a control at Left 100 and the piece at
                                ' Left 65 give 65 - 70 = -5, so the piece snaps to Left 70.
                                If triangle22_4.Top - ctrl.Top <= 10 And triangle22_4.Top - ctrl.Top >= -10 And triangle22_4.Left - (ctrl.Left - 30) <= 10 And triangle22_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Accepts couleur 2 or 4. The neighbour's number goes into
                                    ' chiffre2g, the first operand of this pass's row one.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_4.Top = ctrl.Top
                                        triangle22_4.Left = ctrl.Left - 30
                                        triangle22_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this pass.
                                        gauche = 1
                                    Else
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour is now on the far left: a disabled control exactly 30 pixels
            ' left of the snapped piece.
            If trg2 = 1 Then
                For c = 1 To 61 ' à partir de ici vérifie les triangles à droite de l'opération
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_4.Left - 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then
                                        ' Its d-side key must give couleur 3 or 4. The number goes
                                        ' into chiffre3d, paired later with chiffre1g in row two.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in pass 1, a rejected neighbour re-enables the
                                            ' piece, returns it and ends the handler without
                                            ' opening a window.
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The upper check repeats pass 1's rule (Top exactly 53 less, same Left), feeding
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 ' à partir de ici vérifie les triangles en dessous
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle22_4.Top - 53 = ctrl3.Top And triangle22_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy test as in pass 1. If another disabled even-suffix control sits
            ' exactly where this pass snapped the piece, the placement is undone before the window
            ' opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle22_4" Then
                                    triangle22_4.Enabled = True
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    triangle22_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for pass 2. Row one pairs chiffre2g with chiffre1d, row two chiffre3d with
            ' chiffre1g, and row three chiffre4b with chiffre1h, with the same sign and ordering
            ' rules as pass 1.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul ' ouvre la fenêtre calcul seulement pour poser le calcul (triangle de gauche)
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
                    ' Same random order choice as in pass 1: mul is 1 or 2, and 1 puts the
                    ' neighbour's number first.
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Same "/" handling for unused rows as in pass 1, using this pass's trd2 and trh2.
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
                ' Operand labels follow the same rule as pass 1, based on trd2 and trh2.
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
        ' ici refait pareil pour le troisieme calcul
        If trg1 = 0 And trg2 = 0 Then
            ' Pass 3 runs only when neither earlier pass snapped. The piece is tried 53 pixels
            ' below a disabled odd-suffix control, using that control's b-side key.
            For a = 1 To 61 ' à partir de ici vérifie les triangles au-dessus
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle22_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Both offsets must be within 10 pixels. Example: a control at Top
                                ' 100, Left 40 and the piece at Top 160, Left 45 give 160 - 100 -
                                ' 53 = 7 and 45 - 40 = 5. The piece then snaps to Top 153, Left
                                ' 40.
                                If triangle22_4.Top - ctrl.Top - 53 <= 10 And triangle22_4.Top - ctrl.Top - 53 >= -10 And triangle22_4.Left - ctrl.Left <= 10 And triangle22_4.Left - ctrl.Left >= -10 Then
                                    ' Accepts couleur 1 or 4, the same set the upper-neighbour
                                    ' checks use in passes 1 and 2. The number goes into
                                    ' chiffre2b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle22_4.Top = ctrl.Top + 53
                                        triangle22_4.Left = ctrl.Left
                                        triangle22_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_4.Top = triangle22_1.Top
                                        triangle22_4.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece snapped under its first neighbour, this looks for a disabled control
            ' exactly 30 pixels to its left.
            If trg3 = 1 Then
                For c = 1 To 61 ' à partir de ici vérifie les triangles à gauche
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_4.Left - 30 = ctrl2.Left And triangle22_4.Top = ctrl2.Top Then
                                        ' The d-side key must give couleur 3 or 4. The number goes
                                        ' into chiffre3d for row two.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Looks for a disabled control exactly 30 pixels to the right of the piece. Its g-side
            ' number fills chiffre4g and row three, marked by trh3.
            If trg3 = 1 Then
                For f = 1 To 61 ' à partir de ici vérifie les triangles à droite
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle22_4.Left + 30 = ctrl3.Left And triangle22_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle22_4.Top = triangle22_1.Top
                                            triangle22_4.Left = triangle22_1.Left
                                            triangle22_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Occupancy test again. It undoes a pass 3 snap onto a spot already held by a disabled
            ' even-suffix control.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle22_4.Top = ctrl4.Top And triangle22_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle22_4" Then
                                    triangle22_4.Enabled = True
                                    triangle22_4.Top = triangle22_1.Top
                                    triangle22_4.Left = triangle22_1.Left
                                    triangle22_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for pass 3. Row one pairs chiffre2b with chiffre1h, row two chiffre3d with
            ' chiffre1g, and row three chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul ' ouvre la fenêtre calcul seulement pour poser le calcul (triangle de gauche)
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
                    ' Random operand order for "x", drawn the same way as in the other passes.
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row three in this pass uses the right neighbour's chiffre4g, not an upper
                ' neighbour as in passes 1 and 2.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Same "/" handling for unused rows, using trd3 and trh3.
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
                ' Operand labels as in the other passes, based on trd3 and trh3.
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

        ' Reached only when no Exit Sub fired. If no pass snapped, the piece returns to
        ' triangle22_1's position and its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_4.Top = triangle22_1.Top
            triangle22_4.Left = triangle22_1.Left
        End If
        ' The passes exclude each other, so at most one flag is 1 here and the counter rises by
        ' exactly one per release that opened a calculation window. The new count is written to
        ' compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1 ' à partir de ici met un compteur qui compte le nombre de triangles mis à au moins un des trois calculs
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
