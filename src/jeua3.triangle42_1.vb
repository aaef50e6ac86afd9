' Handles the release of the draggable triangle42_1 piece on panel1. It tries to snap the piece
' next to a triangle already placed, checks that the colours of the touching sides match, and,
' when the piece is placed, opens a calculseul window with one arithmetic exercise per touching
' side. Three placements are tried in a fixed order: to the right of a placed triangle, then to
' its left, then above it. Each later one runs only if the earlier ones did not anchor, and each
' is followed by checks of the other neighbours and an overlap test. Side colours and side numbers
' come from couleur_triangle and chiffrage through shared fields, which are set just before each
' call and read just after it. Any mismatch or overlap sends the piece back to triangle42_2's
' position and leaves at once, while a successful placement disables the piece and raises
' compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle42_1. All state is kept in form-level
    ''' fields: the tr* flags record which placement pass and which extra contacts succeeded, and
    ''' the chiffre* fields collect the side numbers that the calculation window shows.
    ''' </summary>
    Private Sub triangle42_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_1.MouseUpEvent
        ' Button 2 swaps this piece for triangle42_2. The rest of the handler does not run.
        If e.button = 2 Then
            triangle42_1.Visible = False
            triangle42_2.Visible = True
            triangle42_2.BringToFront()
            Exit Sub
        End If
        ' The left button (1) clears _mouseDown. Any other button value goes on to the snapping
        ' code with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release, and every later test relies on them
        ' starting at 0. trg1, trg2 and trg3 mark which of the three anchoring passes snapped the
        ' piece, and the trd* and trh* flags mark the side contact and bottom contact found after
        ' that pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the side numbers of this piece: 3 on the left (g), 7 on the right (d) and 7 on
        ' the bottom (b). They are the partner operands in every exercise built further down.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 7
        ' Pass 1 looks for a placed triangle that this piece now sits to the right of. Only the
        ' names triangle1_2 to triangle61_6 with suffix _2, _4 or _6 are tried, and each name is
        ' compared with every control in panel1, so a name with no matching control is simply
        ' skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b '--- quel triangle gris toucher ?
                For Each ctrl In panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled triangle counts as already placed. It must also lie more than
                        ' one piece height above socle1: with, say, socle1.Top at 400 and a height
                        ' of 53, only Tops below 347 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle7_4" gives "7_4" and couleur1 becomes "coul7_4d", the right
                            ' side of that triangle. The next test reads couleur, so it depends on
                            ' the value couleur_triangle leaves there for couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" '--- la couleur du gris touché
                            Call couleur_triangle()
                            ' The snap window reaches 10 pixels either way around the spot 30
                            ' pixels to the right of the placed triangle, at the same Top.
                            ' Example: a placed triangle at Left 100, Top 50 and a drop at Left
                            ' 135, Top 45 give 135-130 = 5 and 45-50 = -5, both inside, so the
                            ' piece snaps to Left 130, Top 50.
                            If ((triangle42_1.Top - ctrl.Top <= 10) And (triangle42_1.Top - ctrl.Top >= -10)) And ((triangle42_1.Left - (ctrl.Left + 30) <= 10) And (triangle42_1.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Colours 1 to 4 are accepted on the neighbour's right side. Any
                                ' other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre must name the same side before chiffrage runs. The
                                    ' result is read back from chiffred and kept as chiffre2d, the
                                    ' number that faces this piece's left side (chiffre1g).
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves to the exact spot and is disabled, which is
                                    ' the same mark the searches use to recognise a placed
                                    ' triangle. The loops keep running after a match, so if
                                    ' several triangles fall inside the window, the last one found
                                    ' decides the final position and chiffre2d.
                                    triangle42_1.Top = ctrl.Top
                                    triangle42_1.Left = ctrl.Left + 30
                                    triangle42_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the piece back on triangle42_2's
                                    ' position. The exit stops the later passes from anchoring or
                                    ' counting the piece from that reset spot.
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    Exit Sub 'cette ligne est INDISPENSABLE
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This check runs only after pass 1 anchored. It looks for another placed triangle exactly
        ' 30 pixels to the right at the same Top, touching this piece's right side. There is no
        ' snap window or socle test here, because the piece's position was just set exactly.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d '--- quel triangle gris toucher ?
                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left side (g) faces this piece's right side, so
                                ' its colour must be 2 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" '--- la couleur du gris touché
                                Call couleur_triangle()
                                If triangle42_1.Left + 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g, read from chiffreg after chiffrage, is paired
                                        ' with chiffre1d in the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also enables the piece again, since it
                                        ' was disabled when it snapped. Without the exit, trg1
                                        ' would still be 1, and the window would open and the
                                        ' counter would rise for a piece that was sent back.
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        triangle42_1.Enabled = True
                                        Exit Sub 'cette ligne est INDISPENSABLE
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Bottom contact: a placed triangle exactly 53 pixels below at the same Left. Its top side
        ' (h) must have colour 1 or 4, and its number becomes chiffre4h, which is paired later
        ' with the bottom number chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g '--- quel triangle gris toucher ?
                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" '--- la couleur du gris touché
                                Call couleur_triangle()
                                If triangle42_1.Top + 53 = ctrl3.Top And triangle42_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' This is the same rejection as for the right-hand
                                        ' neighbour: back to triangle42_2's position, enabled
                                        ' again, and no window.
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        triangle42_1.Enabled = True
                                        Exit Sub 'cette ligne est INDISPENSABLE
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap test runs whether or not pass 1 anchored. A disabled triangle with suffix
        ' _1, _3 or _5 at exactly this piece's Top and Left means the spot is taken. The name test
        ' stops the piece from matching itself, because its own name ends in _1 and it is disabled
        ' once it snaps.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i '--- quel triangle gris toucher ?
                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_1" Then
                                ' Enabled is set to True both before and after the move, so the
                                ' piece leaves draggable. The exit skips the window and the
                                ' counter.
                                triangle42_1.Enabled = True
                                triangle42_1.Top = triangle42_2.Top
                                triangle42_1.Left = triangle42_2.Left
                                triangle42_1.Enabled = True
                                Exit Sub 'cette ligne est INDISPENSABLE
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise window is built only when pass 1 anchored. The form is shown first and its
        ' labels are filled afterwards. Each row pairs a neighbour's number with the matching side
        ' number of this piece, and operation chooses the sign.
        If trg1 = 1 Then
            Dim c As New calculseul
            c.Show()
            ' Addition keeps the neighbour's number first.
            If operation = 1 Then
                c.chiffre1.Text = chiffre2d
                c.chiffre2.Text = chiffre1g
                c.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) gives 1 or 2 with about equal odds, so the order of the two
                ' factors in a product is chosen at random. Randomize reseeds the generator from
                ' the system timer first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand contact was found. It sets the
            ' neighbour's chiffre3g against this piece's chiffre1d, with the same ordering rules
            ' for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    c.chiffre3.Text = chiffre3g
                    c.chiffre4.Text = chiffre1d
                    c.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = ":"
                End If
            End If
            ' The third row is for the contact below: chiffre4h against the bottom number
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    c.chiffre5.Text = chiffre4h
                    c.chiffre6.Text = chiffre1b
                    c.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                    Else
                        c.chiffre5.Text = chiffre1b
                        c.chiffre6.Text = chiffre4h
                    End If
                    c.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                    Else
                        c.chiffre5.Text = chiffre1b
                        c.chiffre6.Text = chiffre4h
                    End If
                    c.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                    Else
                        c.chiffre5.Text = chiffre1b
                        c.chiffre6.Text = chiffre4h
                    End If
                    c.signe3.Text = ":"
                End If
            End If
            ' A missing contact fills its row with "/" and disables its result box, so nothing can
            ' be typed there.
            If trd1 = 0 Then
                c.chiffre3.Text = "/"
                c.chiffre4.Text = "/"
                c.resultat2.Text = "/"
                c.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                c.chiffre5.Text = "/"
                c.chiffre6.Text = "/"
                c.resultat3.Text = "/"
                c.resultat3.Enabled = False
            End If
            ' When only the first row is present, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                c.total.Text = "/"
                c.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its m labels. Rows shown as "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                c.m1.Text = nombrechiffre & " x"
                c.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c.m3.Text = nombrechiffre & " x"
                    c.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c.m5.Text = nombrechiffre & " x"
                    c.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Pass 2 runs only if pass 1 did not anchor. It looks for the piece about 30 pixels to the
        ' left of a placed triangle, with the same 10-pixel window and socle test. Here the
        ' neighbour's left side (g) faces this piece's right side, so colours 2 and 4 are
        ' accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b '--- quel triangle gris toucher ?
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" '--- la couleur du gris touché
                                Call couleur_triangle()
                                ' Example: a placed triangle at Left 200, Top 80 and a drop at
                                ' Left 162, Top 88 give 162-170 = -8 and 88-80 = 8, both inside,
                                ' so the piece snaps to Left 170, Top 80.
                                If (triangle42_1.Top - ctrl.Top <= 10) And (triangle42_1.Top - ctrl.Top >= -10) And (triangle42_1.Left - (ctrl.Left - 30) <= 10) And (triangle42_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is paired with this piece's right number
                                        ' chiffre1d in the first row. gauche is set to 1 only on
                                        ' this path.
                                        chiffre2g = chiffreg
                                        triangle42_1.Top = ctrl.Top
                                        triangle42_1.Left = ctrl.Left - 30
                                        triangle42_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A mismatch here sends the piece back and exits before
                                        ' any window or counting, as in pass 1.
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        Exit Sub 'cette ligne est INDISPENSABLE
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left contact after pass 2: a placed triangle exactly 30 pixels to the left, whose
            ' right side (d) may have colours 1 to 4. Its number chiffre3d is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d '--- quel triangle gris toucher ?
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" '--- la couleur du gris touché
                                    Call couleur_triangle()
                                    If triangle42_1.Left - 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece was disabled when it snapped in pass 2, so
                                            ' this rejection enables it again before leaving.
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True
                                            Exit Sub 'cette ligne est INDISPENSABLE
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The contact below is checked exactly as after pass 1, but it is recorded in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g '--- quel triangle gris toucher ?
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" '--- la couleur du gris touché
                                    Call couleur_triangle()
                                    If triangle42_1.Top + 53 = ctrl3.Top And triangle42_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True
                                            Exit Sub 'cette ligne est INDISPENSABLE
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The second overlap test uses the position reached by pass 2. If pass 2 found
            ' nothing, the piece is still where it was dropped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i '--- quel triangle gris toucher ?
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_1" Then
                                    triangle42_1.Enabled = True
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    triangle42_1.Enabled = True
                                    Exit Sub 'cette ligne est INDISPENSABLE
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window layout is the same as for pass 1, mirrored for the left-hand placement:
            ' the first row uses chiffre2g with chiffre1d, and the second row uses chiffre3d with
            ' chiffre1g.
            If trg2 = 1 Then
                Dim c As New calculseul
                c.Show()
                If operation = 1 Then
                    c.chiffre1.Text = chiffre2g
                    c.chiffre2.Text = chiffre1d
                    c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The random factor order works exactly as in pass 1's window.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = ":"
                End If

                ' The second row is filled only when the left-hand contact set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = ":"
                    End If

                End If
                ' The third row is filled from chiffre4h and chiffre1b when the contact below set
                ' trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = ":"
                    End If
                End If
                ' A row without a contact shows "/" and disables its result box, the same as in
                ' pass 1's window.
                If trd2 = 0 Then
                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                ' The m labels work the same way here, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Pass 3 runs only if neither side placement anchored. It looks for the piece about 53
        ' pixels above a placed triangle at the same Left. The neighbour's top side (h) must have
        ' colour 1 or 4, and its number chiffre2h is paired with the bottom number chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b '--- quel triangle gris toucher ?
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" '--- la couleur du gris touché
                                Call couleur_triangle()
                                ' Example: a placed triangle at Top 300, Left 60 and a drop at Top
                                ' 250, Left 55 give 250-300+53 = 3 and 55-60 = -5, both inside, so
                                ' the piece snaps to Top 247, Left 60.
                                If (triangle42_1.Top - ctrl.Top + 53 <= 10) And (triangle42_1.Top - ctrl.Top + 53 >= -10) And (triangle42_1.Left - ctrl.Left <= 10) And (triangle42_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle42_1.Top = ctrl.Top - 53
                                        triangle42_1.Left = ctrl.Left
                                        triangle42_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_1.Top = triangle42_2.Top
                                        triangle42_1.Left = triangle42_2.Left
                                        Exit Sub 'cette ligne est INDISPENSABLE
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left contact after pass 3: an exact match 30 pixels to the left is read as chiffre3d
            ' and marked in trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d '--- quel triangle gris toucher ?
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" '--- la couleur du gris touché
                                    Call couleur_triangle()
                                    If triangle42_1.Left - 30 = ctrl2.Left And triangle42_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True
                                            Exit Sub 'cette ligne est INDISPENSABLE
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right contact after pass 3. A match also sets trd3, so a contact on either side
            ' turns on the second row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g '--- quel triangle gris toucher ?
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" '--- la couleur du gris touché
                                    Call couleur_triangle()
                                    If triangle42_1.Left + 30 = ctrl3.Left And triangle42_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle42_1.Top = triangle42_2.Top
                                            triangle42_1.Left = triangle42_2.Left
                                            triangle42_1.Enabled = True
                                            Exit Sub 'cette ligne est INDISPENSABLE
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated with the position reached by pass 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i '--- quel triangle gris toucher ?
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_1.Top = ctrl4.Top And triangle42_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_1" Then
                                    triangle42_1.Enabled = True
                                    triangle42_1.Top = triangle42_2.Top
                                    triangle42_1.Left = triangle42_2.Left
                                    triangle42_1.Enabled = True
                                    Exit Sub 'cette ligne est INDISPENSABLE
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for pass 3: the first row is chiffre2h with chiffre1b, and the second row,
            ' when trd3 is 1, is chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim c As New calculseul
                c.Show()
                If operation = 1 Then
                    c.chiffre1.Text = chiffre2h
                    c.chiffre2.Text = chiffre1b
                    c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        c.chiffre1.Text = chiffre2h
                        c.chiffre2.Text = chiffre1b
                    Else
                        c.chiffre1.Text = chiffre1b
                        c.chiffre2.Text = chiffre2h
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2h
                        c.chiffre2.Text = chiffre1b
                    Else
                        c.chiffre1.Text = chiffre1b
                        c.chiffre2.Text = chiffre2h
                    End If
                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        c.chiffre1.Text = chiffre2h
                        c.chiffre2.Text = chiffre1b
                    Else
                        c.chiffre1.Text = chiffre1b
                        c.chiffre2.Text = chiffre2h
                    End If
                    c.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = ":"
                    End If

                End If
                ' The third row is filled from chiffre4h and chiffre1b when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        c.chiffre5.Text = chiffre4h
                        c.chiffre6.Text = chiffre1b
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c.chiffre5.Text = chiffre4h
                            c.chiffre6.Text = chiffre1b
                        Else
                            c.chiffre5.Text = chiffre1b
                            c.chiffre6.Text = chiffre4h
                        End If
                        c.signe3.Text = ":"
                    End If
                End If
                ' A row whose flag is 0 is set to "/" and its result box disabled, as in the other
                ' windows.
                If trd3 = 0 Then
                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                ' The m labels are filled for the first row and for any row whose trd3 or trh3
                ' flag is 1.
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A snap by any pass counts as one more placed piece, and compteur shows the running
        ' count. Early exits never reach this line, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no pass anchored, the piece returns to triangle42_2's position. This handler did
        ' not disable it on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_1.Top = triangle42_2.Top
            triangle42_1.Left = triangle42_2.Left
        End If
    End Sub
End Class
