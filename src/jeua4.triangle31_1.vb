' Handles the release of the draggable piece triangle31_1 on the board in Panel1. It tries to snap
' the piece next to an already placed piece whose touching side has a compatible colour, then
' checks the piece's other sides against further placed neighbours. Three attempts run in a fixed
' order: the piece to the right of a placed one, then to its left, then above it. Each later
' attempt runs only if the earlier ones did not snap. Colours are read by writing a key into the
' shared couleur1 field, calling couleur_triangle and reading couleur; numbers are read the same
' way through chiffre, chiffrage and the chiffred, chiffreg or chiffreh fields. A snap opens a
' calculseul window with one arithmetic pair per touching side and raises the on-screen counter,
' while a colour mismatch sends the piece back to where triangle31_2 sits.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle31_1. Each Exit Sub below leaves the piece at
    ''' triangle31_2's position, or swapped out, without opening a window or touching the counter,
    ''' so the success-only work near the end is skipped.
    ''' </summary>
    Private Sub triangle31_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_1.MouseUpEvent
        ' The right button only swaps in triangle31_2. The rest of the handler does not run
        ' afterwards; it is not a separate path.
        If e.button = 2 Then triangle31_1.Visible = False : triangle31_2.Visible = True : triangle31_2.BringToFront() : Exit Sub
        ' Only the left button clears the drag flag; any other button value except 2 still goes
        ' through the placement logic.
        If e.button = 1 Then _mouseDown = False
        ' All side flags start at 0 so a previous drop cannot leak into this one. chiffre1g,
        ' chiffre1d and chiffre1b are the values this handler pairs with a neighbour's number for
        ' the left, right and bottom contacts; they are reset here to 2, 2 and 8.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0 : chiffre1g = 2 : chiffre1d = 2 : chiffre1b = 8
        ' Phase one looks for a placed piece that triangle31_1 was dropped just to the right of.
        ' Only names ending in _2, _4 or _6 are candidates; the odd-suffixed names are checked
        ' separately near the end.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For a = 12 and b = 4 the name is triangle12_4.
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' Scanning the whole Panel1 collection for each of the 183 names (61 × 3) finds
                ' the control by name; a name with no control simply never matches.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, since this handler disables
                        ' triangle31_1 itself when it snaps. As anchors, it only takes pieces
                        ' whose top is more than one piece height above socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. The d suffix asks for the
                            ' colour of that piece's right side, which faces the dropped piece.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" : couleur_triangle()
                            ' Snap window: the drop must lie within ±10 px, both ways, of the spot
                            ' 30 px right of the candidate. Example: a candidate at Left 100, Top
                            ' 200 and a drop at Left 137, Top 195 give offsets 7 and -5, which
                            ' match, but Left 141 gives 11 and fails.
                            If triangle31_1.Top - ctrl.Top <= 10 And triangle31_1.Top - ctrl.Top >= -10 And triangle31_1.Left - (ctrl.Left + 30) <= 10 And triangle31_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 2 and 4 are accepted on this side, while other sides
                                ' accept 3 or 4 and 1 or 4, so colour 4 fits every side. On a
                                ' mismatch the piece jumps to triangle31_2's position and the
                                ' handler ends, with Enabled left unchanged on that path.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The number from chiffrage is kept in chiffre2d as the
                                    ' anchor's operand. The piece is then aligned exactly and
                                    ' disabled, so the following checks and later drops treat it
                                    ' as placed.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" : chiffrage() : chiffre2d = chiffred : triangle31_1.Top = ctrl.Top : triangle31_1.Left = ctrl.Left + 30 : triangle31_1.Enabled = False : trg1 = 1
                                Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbour check, done only after a snap: a placed piece on the same Top whose Left
        ' is exactly 30 px more touches our right side. Exact equality is used because the piece
        ' was just aligned exactly to its anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in g because the neighbour's left side faces our
                                ' right side. A mismatch here undoes the snap, re-enabling the
                                ' piece, before leaving.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" : couleur_triangle()
                                If triangle31_1.Left + 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        ' chiffre3g holds this neighbour's number for the second
                                        ' operand pair.
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g" : chiffrage() : chiffre3g = chiffreg : trd1 = 1
                                    Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Bottom-neighbour check: a placed piece at the same Left and exactly 53 px lower touches
        ' the bottom, and its h side must be colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" : couleur_triangle()
                                If triangle31_1.Top + 53 = ctrl3.Top And triangle31_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        ' Its number goes to chiffre4h, which feeds the third
                                        ' operand pair.
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h" : chiffrage() : chiffre4h = chiffreh : trh1 = 1
                                    Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check over the odd-suffixed names at exactly the same Top and Left. If a
        ' disabled one already sits there, the drop is undone. The name test stops triangle31_1,
        ' which has an odd suffix itself, from matching its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And ctrl4.Name <> "triangle31_1" Then triangle31_1.Enabled = True : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise window for phase one. The first pair is always filled; the second
        ' and third are filled only when the right or bottom neighbour matched.
        If trg1 = 1 Then
            Dim f1 As New calculseul
            f1.Show()
            ' operation picks the drill by the sign it shows: 1 "+", 2 "-", 3 "x", 4 ":". For "+"
            ' the neighbour's number is written first.
            If operation = 1 Then f1.chiffre1.Text = chiffre2d : f1.chiffre2.Text = chiffre1g : f1.signe1.Text = "+"
            If operation = 2 Then
                ' For "-" the larger value goes first, so values 5 and 2 show as 5 - 2 whichever
                ' side each came from.
                If chiffre2d > chiffre1g Then f1.chiffre1.Text = chiffre2d : f1.chiffre2.Text = chiffre1g Else f1.chiffre1.Text = chiffre1g : f1.chiffre2.Text = chiffre2d
                f1.signe1.Text = "-"
            End If
            If operation = 3 Then
                Randomize()
                ' Randomize reseeds first, and Rnd returns a value in [0, 1), so this yields 1 or
                ' 2 (Rnd 0.7 gives Int(2.4) = 2). The result chooses which factor is shown first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then f1.chiffre1.Text = chiffre2d : f1.chiffre2.Text = chiffre1g
                If mul = 2 Then f1.chiffre1.Text = chiffre1g : f1.chiffre2.Text = chiffre2d
                f1.signe1.Text = "x"
            End If
            If operation = 4 Then
                ' For ":" the values are ordered like subtraction, larger first.
                If chiffre2d > chiffre1g Then f1.chiffre1.Text = chiffre2d : f1.chiffre2.Text = chiffre1g Else f1.chiffre1.Text = chiffre1g : f1.chiffre2.Text = chiffre2d
                f1.signe1.Text = ":"
            End If
            ' Second pair: the right neighbour's number against chiffre1d, with the same ordering
            ' rules per operation as the first pair.
            If trd1 = 1 Then
                If operation = 1 Then f1.chiffre3.Text = chiffre3g : f1.chiffre4.Text = chiffre1d : f1.signe2.Text = "+"
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then f1.chiffre3.Text = chiffre3g : f1.chiffre4.Text = chiffre1d Else f1.chiffre3.Text = chiffre1d : f1.chiffre4.Text = chiffre3g
                    f1.signe2.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then f1.chiffre3.Text = chiffre3g : f1.chiffre4.Text = chiffre1d
                    If mul = 2 Then f1.chiffre3.Text = chiffre1d : f1.chiffre4.Text = chiffre3g
                    f1.signe2.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre3g > chiffre1d Then f1.chiffre3.Text = chiffre3g : f1.chiffre4.Text = chiffre1d Else f1.chiffre3.Text = chiffre1d : f1.chiffre4.Text = chiffre3g
                    f1.signe2.Text = ":"
                End If
            End If
            ' Third pair: the bottom neighbour's number against chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then f1.chiffre5.Text = chiffre4h : f1.chiffre6.Text = chiffre1b : f1.signe3.Text = "+"
                If operation = 2 Then
                    If chiffre4h > chiffre1b Then f1.chiffre5.Text = chiffre4h : f1.chiffre6.Text = chiffre1b Else f1.chiffre5.Text = chiffre1b : f1.chiffre6.Text = chiffre4h
                    f1.signe3.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then f1.chiffre5.Text = chiffre4h : f1.chiffre6.Text = chiffre1b
                    If mul = 2 Then f1.chiffre5.Text = chiffre1b : f1.chiffre6.Text = chiffre4h
                    f1.signe3.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre4h > chiffre1b Then f1.chiffre5.Text = chiffre4h : f1.chiffre6.Text = chiffre1b Else f1.chiffre5.Text = chiffre1b : f1.chiffre6.Text = chiffre4h
                    f1.signe3.Text = ":"
                End If
            End If
            ' A side with no neighbour gets "/" placeholders and a disabled result box. When both
            ' are missing, the total box is disabled too, since only one calculation remains.
            If trd1 = 0 Then f1.chiffre3.Text = "/" : f1.chiffre4.Text = "/" : f1.resultat2.Text = "/" : f1.resultat2.Enabled = False
            If trh1 = 0 Then f1.chiffre5.Text = "/" : f1.chiffre6.Text = "/" : f1.resultat3.Text = "/" : f1.resultat3.Enabled = False
            If trd1 = 0 And trh1 = 0 Then f1.total.Text = "/" : f1.total.Enabled = False
            ' When chiffremultiple is 1, each shown operand gets a multiplier label such as "3 x"
            ' built from nombrechiffre. Labels for absent pairs are not touched here.
            If chiffremultiple = 1 Then
                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Phase two runs only if phase one did not snap. The drop is tested against the spot 30 px
        ' left of each placed piece, using that piece's g side with colours 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" : couleur_triangle()
                                If triangle31_1.Top - ctrl.Top <= 10 And triangle31_1.Top - ctrl.Top >= -10 And triangle31_1.Left - (ctrl.Left - 30) <= 10 And triangle31_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        ' The anchor's number is kept in chiffre2g, and the piece
                                        ' is aligned 30 px left of the anchor and disabled.
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g" : chiffrage() : chiffre2g = chiffreg : triangle31_1.Top = ctrl.Top : triangle31_1.Left = ctrl.Left - 30 : triangle31_1.Enabled = False : trg2 = 1 : gauche = 1
                                    Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour: a placed piece exactly 30 px further left on the same row, whose d
            ' side must be colour 2 or 4; its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" : couleur_triangle()
                                    If triangle31_1.Left - 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" : chiffrage() : chiffre3d = chiffred : trd2 = 1
                                        Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Bottom-neighbour test, the same as in phase one; its number also lands in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" : couleur_triangle()
                                    If triangle31_1.Top + 53 = ctrl3.Top And triangle31_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h" : chiffrage() : chiffre4h = chiffreh : trh2 = 1
                                        Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as phase one, now against the phase-two position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And ctrl4.Name <> "triangle31_1" Then triangle31_1.Enabled = True : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                            End If
                        End If
                    Next
                Next
            Next
            ' Phase two's window mirrors phase one with the sides swapped: chiffre2g pairs with
            ' chiffre1d, and chiffre3d pairs with chiffre1g.
            If trg2 = 1 Then
                Dim f2 As New calculseul
                f2.Show()
                If operation = 1 Then f2.chiffre1.Text = chiffre2g : f2.chiffre2.Text = chiffre1d : f2.signe1.Text = "+"
                If operation = 2 Then
                    If chiffre2g > chiffre1d Then f2.chiffre1.Text = chiffre2g : f2.chiffre2.Text = chiffre1d Else f2.chiffre1.Text = chiffre1d : f2.chiffre2.Text = chiffre2g
                    f2.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then f2.chiffre1.Text = chiffre2g : f2.chiffre2.Text = chiffre1d
                    If mul = 2 Then f2.chiffre1.Text = chiffre1d : f2.chiffre2.Text = chiffre2g
                    f2.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2g > chiffre1d Then f2.chiffre1.Text = chiffre2g : f2.chiffre2.Text = chiffre1d Else f2.chiffre1.Text = chiffre1d : f2.chiffre2.Text = chiffre2g
                    f2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then f2.chiffre3.Text = chiffre3d : f2.chiffre4.Text = chiffre1g : f2.signe2.Text = "+"
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then f2.chiffre3.Text = chiffre3d : f2.chiffre4.Text = chiffre1g Else f2.chiffre3.Text = chiffre1g : f2.chiffre4.Text = chiffre3d
                        f2.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then f2.chiffre3.Text = chiffre3d : f2.chiffre4.Text = chiffre1g
                        If mul = 2 Then f2.chiffre3.Text = chiffre1g : f2.chiffre4.Text = chiffre3d
                        f2.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then f2.chiffre3.Text = chiffre3d : f2.chiffre4.Text = chiffre1g Else f2.chiffre3.Text = chiffre1g : f2.chiffre4.Text = chiffre3d
                        f2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then f2.chiffre5.Text = chiffre4h : f2.chiffre6.Text = chiffre1b : f2.signe3.Text = "+"
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then f2.chiffre5.Text = chiffre4h : f2.chiffre6.Text = chiffre1b Else f2.chiffre5.Text = chiffre1b : f2.chiffre6.Text = chiffre4h
                        f2.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then f2.chiffre5.Text = chiffre4h : f2.chiffre6.Text = chiffre1b
                        If mul = 2 Then f2.chiffre5.Text = chiffre1b : f2.chiffre6.Text = chiffre4h
                        f2.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then f2.chiffre5.Text = chiffre4h : f2.chiffre6.Text = chiffre1b Else f2.chiffre5.Text = chiffre1b : f2.chiffre6.Text = chiffre4h
                        f2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then f2.chiffre3.Text = "/" : f2.chiffre4.Text = "/" : f2.resultat2.Text = "/" : f2.resultat2.Enabled = False
                If trh2 = 0 Then f2.chiffre5.Text = "/" : f2.chiffre6.Text = "/" : f2.resultat3.Text = "/" : f2.resultat3.Enabled = False
                If trd2 = 0 And trh2 = 0 Then f2.total.Text = "/" : f2.total.Enabled = False
                If chiffremultiple = 1 Then
                    f2.m1.Text = nombrechiffre & " x"
                    f2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f2.m3.Text = nombrechiffre & " x"
                        f2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f2.m5.Text = nombrechiffre & " x"
                        f2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Phase three runs only when neither side snap happened. The drop must be within ±10 px of
        ' the spot 53 px above a placed piece, tested against that piece's h side with colours 1
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h" : couleur_triangle()
                                ' Example: an anchor at Top 300 and a drop at Top 250 give 250 -
                                ' 300 + 53 = 3, inside the window, and the piece is then set to
                                ' Top 247.
                                If triangle31_1.Top - ctrl.Top + 53 <= 10 And triangle31_1.Top - ctrl.Top + 53 >= -10 And triangle31_1.Left - ctrl.Left <= 10 And triangle31_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h" : chiffrage() : chiffre2h = chiffreh : triangle31_1.Top = ctrl.Top - 53 : triangle31_1.Left = ctrl.Left : triangle31_1.Enabled = False : trg3 = 1
                                    Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' On the new row, the piece is then checked against a left neighbour exactly 30 px
            ' further left, which must show colour 2 or 4 on its d side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" : couleur_triangle()
                                    If triangle31_1.Left - 30 = ctrl2.Left And triangle31_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" : chiffrage() : chiffre3d = chiffred : trd3 = 1
                                        Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour at Left + 30 on the same row must show colour 3 or 4 on its g
            ' side.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" : couleur_triangle()
                                    If triangle31_1.Left + 30 = ctrl3.Left And triangle31_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g" : chiffrage() : chiffre3g = chiffreg : trd3 = 1
                                        Else : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as the other phases, now against the phase-three position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_1.Top = ctrl4.Top And triangle31_1.Left = ctrl4.Left And ctrl4.Name <> "triangle31_1" Then triangle31_1.Enabled = True : triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left : triangle31_1.Enabled = True : Exit Sub
                            End If
                        End If
                    Next
                Next
            Next
            ' Phase three's first pair uses the anchor's number, chiffre2h, against chiffre1b,
            ' with the same sign and ordering rules.
            If trg3 = 1 Then
                Dim f3 As New calculseul
                f3.Show()
                If operation = 1 Then f3.chiffre1.Text = chiffre2h : f3.chiffre2.Text = chiffre1b : f3.signe1.Text = "+"
                If operation = 2 Then
                    If chiffre2h > chiffre1b Then f3.chiffre1.Text = chiffre2h : f3.chiffre2.Text = chiffre1b Else f3.chiffre1.Text = chiffre1b : f3.chiffre2.Text = chiffre2h
                    f3.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then f3.chiffre1.Text = chiffre2h : f3.chiffre2.Text = chiffre1b
                    If mul = 2 Then f3.chiffre1.Text = chiffre1b : f3.chiffre2.Text = chiffre2h
                    f3.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2h > chiffre1b Then f3.chiffre1.Text = chiffre2h : f3.chiffre2.Text = chiffre1b Else f3.chiffre1.Text = chiffre1b : f3.chiffre2.Text = chiffre2h
                    f3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    ' The second pair takes chiffre3d against chiffre1g.
                    If operation = 1 Then f3.chiffre3.Text = chiffre3d : f3.chiffre4.Text = chiffre1g : f3.signe2.Text = "+"
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then f3.chiffre3.Text = chiffre3d : f3.chiffre4.Text = chiffre1g Else f3.chiffre3.Text = chiffre1g : f3.chiffre4.Text = chiffre3d
                        f3.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then f3.chiffre3.Text = chiffre3d : f3.chiffre4.Text = chiffre1g
                        If mul = 2 Then f3.chiffre3.Text = chiffre1g : f3.chiffre4.Text = chiffre3d
                        f3.signe2.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then f3.chiffre3.Text = chiffre3d : f3.chiffre4.Text = chiffre1g Else f3.chiffre3.Text = chiffre1g : f3.chiffre4.Text = chiffre3d
                        f3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then f3.chiffre5.Text = chiffre4h : f3.chiffre6.Text = chiffre1b : f3.signe3.Text = "+"
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then f3.chiffre5.Text = chiffre4h : f3.chiffre6.Text = chiffre1b Else f3.chiffre5.Text = chiffre1b : f3.chiffre6.Text = chiffre4h
                        f3.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then f3.chiffre5.Text = chiffre4h : f3.chiffre6.Text = chiffre1b
                        If mul = 2 Then f3.chiffre5.Text = chiffre1b : f3.chiffre6.Text = chiffre4h
                        f3.signe3.Text = "x"
                    End If
                    If operation = 4 Then
                        If chiffre4h > chiffre1b Then f3.chiffre5.Text = chiffre4h : f3.chiffre6.Text = chiffre1b Else f3.chiffre5.Text = chiffre1b : f3.chiffre6.Text = chiffre4h
                        f3.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled boxes follow the same rules as in the other phases.
                If trd3 = 0 Then f3.chiffre3.Text = "/" : f3.chiffre4.Text = "/" : f3.resultat2.Text = "/" : f3.resultat2.Enabled = False
                If trh3 = 0 Then f3.chiffre5.Text = "/" : f3.chiffre6.Text = "/" : f3.resultat3.Text = "/" : f3.resultat3.Enabled = False
                If trd3 = 0 And trh3 = 0 Then f3.total.Text = "/" : f3.total.Enabled = False
                If chiffremultiple = 1 Then
                    f3.m1.Text = nombrechiffre & " x"
                    f3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f3.m3.Text = nombrechiffre & " x"
                        f3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f3.m5.Text = nombrechiffre & " x"
                        f3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Any snap counts as one placed piece, and the counter label shows the new total; early
        ' exits never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        ' When nothing snapped, the piece returns to triangle31_2's position, the same spot that
        ' every rejection uses.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then triangle31_1.Top = triangle31_2.Top : triangle31_1.Left = triangle31_2.Left
    End Sub
End Class
