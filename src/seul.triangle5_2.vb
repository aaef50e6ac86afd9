' Handles the end of a drag of the board piece triangle5_2 inside Panel1. A right click swaps it
' for triangle5_3. Any other release tries to snap it next to a piece already fixed on the board,
' trying in turn to its right, to its left, then below. Each attempt checks colour codes through
' couleur_triangle and reads edge numbers through chiffrage, both driven by class-level name
' fields set just before the call. It then checks the other neighbours and tests for overlap, and
' a failed check sends the piece back to triangle5_1's position. A successful placement opens a
' calculseul window with up to three arithmetic rows chosen by operation, starts Timer2, sets
' valide and increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle5_2 and returns nothing. Its effects are
    ''' the piece's position and Enabled state, the class-level flags and chiffre fields, and, after
    ''' a successful placement, a new calculseul window and the counter. Every Exit Sub skips the
    ''' remaining steps, so a rejected drop neither opens a window nor changes the counter.
    ''' </summary>
    Private Sub triangle5_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_2.MouseUpEvent
        ' Button value 2 is the right button, as in the VB6 mouse constants. It swaps the visible
        ' piece for triangle5_3 and leaves before any snapping code, so a right click never moves
        ' or places triangle5_2.
        If e.button = 2 Then
            triangle5_2.Visible = False
            triangle5_3.Visible = True
            triangle5_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag. The placement search below still runs for any button
        ' value other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine tr flags are class fields, so they must be reset on every drop. Later branches
        ' test trg1, trg2 and trg3 to choose which placement attempt runs, and leftover 1s from an
        ' earlier drop would skip attempts or fill the window with old rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three numbers this piece contributes to the arithmetic rows. The blocks
        ' below pair chiffre1g with a neighbour's d key, chiffre1d with a neighbour's g key and
        ' chiffre1h with a neighbour's b key, whichever attempt succeeds.
        chiffre1g = 7
        chiffre1d = 6
        chiffre1h = 8
        ' First attempt: place triangle5_2 to the right of a fixed piece. Candidate names run from
        ' triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5, which is 183 names. Each name
        ' is compared against every control in Panel1, so the work grows with both the name range
        ' and the panel's control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a piece already fixed on the board. A
                        ' candidate is only considered while triangle5_2's top is strictly above
                        ' socle1's top minus triangle1_1's height. All three attempts use the same
                        ' test, so a drop lower than that matches nothing and the piece returns
                        ' home at the end.
                        If Not ctrl.Enabled And triangle5_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-letter prefix, so triangle12_3
                            ' gives the key coul12_3d. The length 12 only has to cover the rest of
                            ' the name. The d key is the one read for a candidate whose neighbour
                            ' sits 30 pixels to its right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first. The call runs for every disabled candidate, including those
                            ' that then fail the distance test.
                            couleur_triangle()
                            ' This is a window of ±10 pixels on each axis around the slot 30
                            ' pixels right of the candidate. Example: a candidate at Left 100, Top
                            ' 200 and a drop at Left 135, Top 205 give 135 - 130 = 5 and 205 - 200
                            ' = 5. Both are in range, so the piece snaps to Left 130, Top 200.
                            If triangle5_2.Top - ctrl.Top <= 10 And triangle5_2.Top - ctrl.Top >= -10 And triangle5_2.Left - (ctrl.Left + 30) <= 10 And triangle5_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 accept a neighbour on this side. Any
                                ' other code on a candidate within range sends the piece back to
                                ' triangle5_1's position and ends the handler, even if a later
                                ' candidate would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage works from the name in chiffre, and the next line
                                    ' reads chiffred, so chiffre has to be assigned before the
                                    ' call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly on the slot, so the
                                    ' neighbour checks that follow can use exact equality rather
                                    ' than a tolerance. Any later candidates in this same loop are
                                    ' then measured against the snapped position.
                                    triangle5_2.Top = ctrl.Top
                                    triangle5_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle5_2 as fixed, the same state the
                                    ' loops look for in other pieces. From here on, each rejection
                                    ' path has to set Enabled back to True.
                                    triangle5_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle5_1's position serves as the home spot for every
                                    ' rejection in this handler.
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece fixed right of a neighbour, look for a second fixed piece exactly 30
        ' pixels further right at the same Top. Its g key must carry colour 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' The g key is read because this neighbour touches triangle5_2
                                ' from the right, the side paired with chiffre1d.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact match only, because the piece was snapped onto the
                                ' neighbour grid, so a neighbour on that grid lines up to the
                                ' pixel.
                                If triangle5_2.Left + 30 = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                    ' A neighbour with any other colour on this side undoes the
                                    ' whole placement. The piece goes home and is re-enabled, and
                                    ' no window or counter update happens.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second row,
                                        ' and trd1 = 1 enables that row in the window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        triangle5_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Last neighbour check for the first attempt is a fixed piece exactly 53 pixels higher at
        ' the same Left. Its b key must be colour 2 or 4, and its number goes to chiffre4b for the
        ' third row, paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle5_2.Top - 53 = ctrl3.Top And triangle5_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        triangle5_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the even-suffix names _2, _4 and _6. If a fixed one already sits at
        ' exactly the current position, the drop is undone. It runs even when nothing snapped,
        ' then comparing the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' triangle5_2 has an even suffix and is disabled once snapped, so
                            ' without the name test it would find itself at its own position and
                            ' reject every placement.
                            If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                triangle5_2.Enabled = True
                                triangle5_2.Top = triangle5_1.Top
                                triangle5_2.Left = triangle5_1.Left
                                triangle5_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The first attempt succeeded, so open a new calculseul window, start Timer2 and set
        ' valide to 1. Each row is filled according to operation, with signs +, -, x and : for
        ' values 1 to 4. Any other value leaves chiffre1, chiffre2 and signe1 as the window sets
        ' them.
        If trg1 = 1 Then
            Dim calcul As calculseul
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Addition keeps a fixed order: the neighbour's number first, then this piece's.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction compares the two values with > and shows the greater first. Example:
                ' chiffre2d = 3 and chiffre1g = 7 give 7 - 3. Equal values fall to the Else
                ' branch, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize without an argument reseeds from the system timer. Rnd returns a value
                ' in [0, 1), so Int(2 * Rnd() + 1) is always 1 or 2 and picks which factor is
                ' shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, so 2 and 8 are shown
                ' as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when a neighbour was found 30 pixels further right. It
            ' uses chiffre3g against chiffre1d with the same per-operation ordering.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row is filled only when a neighbour sits 53 pixels above. It uses
            ' chiffre4b against chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled, so only filled rows can be answered.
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
            ' total is blanked and disabled only when both extra rows are missing. With either
            ' extra row present it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels get nombrechiffre followed by " x". m1 and
            ' m2 are always set here, while m3 to m6 are set only for rows that have a neighbour.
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
        ' Second attempt, reached only when the first did not snap: place triangle5_2 to the left
        ' of a fixed piece at Left - 30. The candidate's g key must be colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle5_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This is the same ±10 window, now around the slot 30 pixels left
                                ' of the candidate. Example: candidate Left 100, Top 200 and drop
                                ' Left 75, Top 198 give 75 - 70 = 5 and -2, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle5_2.Top - ctrl.Top <= 10 And triangle5_2.Top - ctrl.Top >= -10 And triangle5_2.Left - (ctrl.Left - 30) <= 10 And triangle5_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The candidate's g number goes to chiffre2g and is paired
                                        ' with this piece's chiffre1d in the first row.
                                        chiffre2g = chiffreg
                                        triangle5_2.Top = ctrl.Top
                                        triangle5_2.Left = ctrl.Left - 30
                                        triangle5_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not cleared at
                                        ' the start of the handler, unlike the tr flags.
                                        gauche = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This mirrors the first attempt's neighbour check. A fixed piece exactly 30 pixels
            ' further left must offer colour 1 or 4 on its d key, and its number goes to chiffre3d
            ' for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle5_2.Left - 30 = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            ' The piece was disabled by the snap, so rejection
                                            ' re-enables it along with sending it home.
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check for a piece above uses the same rule as before: colour 2 or 4 on the b
            ' key. chiffre4b is the same field the first attempt writes, and only one attempt can
            ' reach its window per drop.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle5_2.Top - 53 = ctrl3.Top And triangle5_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first attempt. It runs whenever the second attempt
            ' runs, snapped or not.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                    triangle5_2.Enabled = True
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    triangle5_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for a left-side placement. The pairings become chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: operation 2 with chiffre2g = 9 against chiffre1d = 6 shows 9 - 6.
                    ' With chiffre2g = 2 it shows 6 - 2.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' The second row uses the left neighbour's chiffre3d against this piece's
                ' chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The third row uses the piece above, chiffre4b against chiffre1h.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The blanking rules match the first attempt but are driven by trd2 and trh2.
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
        ' Third attempt, reached only when neither side placement snapped: place the piece
        ' directly below a fixed piece, 53 pixels lower at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle5_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The vertical window is centred on ctrl.Top + 53. Example: a
                                ' candidate at Top 200, Left 100 and a drop at Top 258, Left 95
                                ' give 258 - 200 - 53 = 5 and 95 - 100 = -5. Both are within ±10,
                                ' so the piece snaps to Top 253, Left 100.
                                If triangle5_2.Top - ctrl.Top - 53 <= 10 And triangle5_2.Top - ctrl.Top - 53 >= -10 And triangle5_2.Left - ctrl.Left <= 10 And triangle5_2.Left - ctrl.Left >= -10 Then
                                    ' The candidate's b key must be colour 2 or 4. Its number goes
                                    ' to chiffre2b and is paired with this piece's chiffre1h in
                                    ' the first row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle5_2.Top = ctrl.Top + 53
                                        triangle5_2.Left = ctrl.Left
                                        triangle5_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a drop below, the left neighbour at Left - 30 is checked through its d key.
            ' The right neighbour at Left + 30 is checked below through its g key.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' A match fills chiffre3d for the second row, paired with
                                    ' chiffre1g. A wrong colour sends the piece home re-enabled.
                                    If triangle5_2.Left - 30 = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour must show colour 3 or 4 on its g key. Its number goes to
            ' chiffre4g for the third row, paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle5_2.Left + 30 = ctrl3.Left And triangle5_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check, run once more for this attempt against the current position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                    triangle5_2.Enabled = True
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    triangle5_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for a placement below. The pairings are chiffre2b with chiffre1h, chiffre3d
            ' with chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Example: operation 1 with chiffre2b = 5 shows 5 + 8, because chiffre1h was set
                ' to 8 at the top of the handler.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' The second row here comes from the left neighbour, as in the second attempt.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' The third row comes from the right neighbour, chiffre4g against chiffre1d.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows without a neighbour are blanked and disabled, driven by trd3 and trh3.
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
        ' Nothing snapped, so the piece returns to triangle5_1's position. A drop that was too low
        ' or near no fixed piece ends here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_2.Top = triangle5_1.Top
            triangle5_2.Left = triangle5_1.Left
        End If
        ' Each attempt runs only if the earlier ones set no flag, so at most one window opens per
        ' drop. The counter rises only after every colour and overlap check passed, because each
        ' rejection leaves earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
