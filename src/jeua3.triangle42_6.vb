' Handles the mouse release of one draggable triangle piece in Panel1. It tries to snap the piece
' beside a placed piece, checks the piece's other neighbours, and opens a calculation window built
' from the values on the touching edges. Placement is tried in three phases, in order: to the
' right of a placed piece, to its left, then below it. A later phase runs only when the earlier
' ones found no match. Placed pieces are recognised everywhere by Enabled = False, and colour and
' value lookups go through couleur1 with couleur_triangle and chiffre with chiffrage, whose
' results are read back from couleur and from chiffred, chiffreg or chiffreb. A rejected match
' sends the piece back to triangle42_1's position and leaves the handler, while a successful drop
' raises the on-screen piece counter.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs once per mouse release on triangle42_6. The flags, loop names and chiffre values it
    ''' uses are not declared here, so they persist between calls, which is why the flags and this
    ''' piece's own values are set again at the start of every call.
    ''' </summary>
    Private Sub triangle42_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_6.MouseUpEvent

        ' Button code 2 is the right button and 1 the left. Right-click swaps this piece for
        ' triangle42_1, and the snap logic below does not run.
        If e.button = 2 Then
            ' Hiding this control and bringing triangle42_1 to the front swaps which of the two
            ' the player sees. triangle42_1's position is also where every rejected drop below
            ' sends this piece back.
            triangle42_6.Visible = False
            triangle42_1.Visible = True
            triangle42_1.BringToFront()
            Exit Sub
        End If

        ' Only button code 1 clears the drag flag. A release with any code other than 1 or 2 still
        ' runs the placement logic with _mouseDown left as it was.
        If e.button = 1 Then

            _mouseDown = False
        End If

        ' All nine flags start at 0 on each release. The digit after trg, trd or trh names the
        ' phase (1, 2 or 3). trg records the main snap, and trd and trh record the two neighbours
        ' found in that phase. Together they decide which rows of the calculation window get
        ' filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values this piece contributes to the window. chiffre1g is always
        ' paired with a neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1h
        ' with a neighbour's b value, in every phase.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1h = 7

        'test sur les socles gauche,droit et haut
        For a = 1 To 61 Step 1
            ' Odd suffixes 1, 3 and 5 with indices 1 to 61 give the anchor names scanned, from
            ' triangle1_1 to triangle61_5. A name is found by walking all of Panel1's controls, so
            ' a name with no matching control is simply skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (Enabled = False) can be anchors, and only while the
                        ' drop point is above socle1 by at least one piece height, measured with
                        ' triangle1_1.Height. A drop lower than that never snaps in any phase.
                        If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = coul12_3d. The trailing d, g or b
                            ' picks which edge of that piece is looked up, and couleur is read
                            ' right after the call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is the snap window: the piece must lie within 10 on both axes
                            ' of the spot 30 to the right of the anchor, at the same Top. Example:
                            ' an anchor at Left 100, Top 200 and a piece at Left 137, Top 195 give
                            ' 137 - 130 = 7 and 195 - 200 = -5. Both are inside the window, so the
                            ' piece moves to Left 130, Top 200.
                            If triangle42_6.Top - ctrl.Top <= 10 And triangle42_6.Top - ctrl.Top >= -10 And triangle42_6.Left - (ctrl.Left + 30) <= 10 And triangle42_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts colours 1 to 4. Any other code on an anchor in
                                ' range rejects the drop at once, even if an anchor later in the
                                ' scan would have matched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' The same key goes to chiffrage, and its result is taken from
                                    ' chiffred. It is kept in chiffre2d as the anchor's operand
                                    ' for the first calculation row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle42_6.Top = ctrl.Top
                                    triangle42_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test every scan here applies to other pieces.
                                    triangle42_6.Enabled = False
                                    ' The loops keep running after a match, so a later anchor in
                                    ' range can still move the piece again or reject the drop.
                                    trg1 = 1

                                Else
                                    ' A rejection returns the piece to triangle42_1's position and
                                    ' exits, so no window opens and the counter is not raised.
                                    triangle42_6.Top = triangle42_1.Top
                                    triangle42_6.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl


            Next b
        Next a
        '########################################################################
        'Si il est associé au socle de gauche
        '########################################################################

        If trg1 = 1 Then

            ' With the piece fixed at its snapped spot, this scan looks for a placed piece exactly
            ' 30 to its right on the same Top. The test uses equality, so only a piece sitting at
            ' exactly that offset counts.
            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in g here. For triangle7_5 it is coul7_5g.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle42_6.Left + 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                    ' A g edge accepts only colours 1 and 4. On a mismatch the
                                    ' piece is sent back and re-enabled, which undoes the snap
                                    ' that was already made.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second row,
                                        ' which trd1 = 1 switches on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        triangle42_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next ctrl2
                Next d
            Next c
        End If

        '########################################################################
        'Si il est associé au socle de droit
        '########################################################################
        If trg1 = 1 Then

            ' The second neighbour is a placed piece exactly 53 above this one at the same Left,
            ' looked up through its b edge.
            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle42_6.Top - 53 = ctrl3.Top And triangle42_6.Left = ctrl3.Left Then
                                    ' A b edge accepts colours 2 and 4. Any other code undoes the
                                    ' whole drop in the same way.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is written by both the first and second phases
                                        ' and fills the third row whenever trh1 or trh2 is 1.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        triangle42_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If


                    Next ctrl3
                Next g
            Next f
        End If
        '########################################################################
        'Si il n'est associé à aucun socle
        '########################################################################

        For h = 1 To 61 Step 1

            ' Even suffixes 2, 4 and 6 form the set this piece's own name belongs to. The name
            ' test skips triangle42_6, so the piece never collides with its own position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Exact overlap with another placed even-suffix piece means the spot
                            ' is taken. The piece is re-enabled and moved back, and the handler
                            ' exits before any window opens or the counter changes.
                            If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
                                triangle42_6.Enabled = True
                                triangle42_6.Top = triangle42_1.Top
                                triangle42_6.Left = triangle42_1.Left
                                triangle42_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4

            Next i
        Next h
        '########################################################################
        'gestion du calcul lorsqu'il y a un chiffre à gauche et à droite
        '########################################################################
        If trg1 = 1 Then
            ' One calculseul window opens per successful snap. Its first row holds the anchor
            ' pair, the second holds the pair with the piece to the right, and the third holds the
            ' pair with the piece above.
            Dim fenetre1 As New calculseul
            fenetre1.Show()
            ' operation picks the sign. With 1 the anchor value goes first; with 2 and 4 the
            ' larger value goes first; with 3 the order is random. Any other value leaves the
            ' first row's numbers and sign unset.
            If operation = 1 Then
                fenetre1.chiffre1.Text = chiffre2d
                fenetre1.chiffre2.Text = chiffre1g
                fenetre1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first so the subtraction reads as a non-negative
                ' difference. With chiffre2d = 2 and chiffre1g = 3 the row shows 3 - 2. Equal
                ' values take the Else branch, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd() = 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so with two positive numbers the
                ' quotient asked for is never below 1.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = ":"
            End If

            ' The second row follows the same ordering rules with chiffre3g against chiffre1d. In
            ' the multiply case a fresh random draw is made, so the two rows may be ordered
            ' differently.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre3.Text = chiffre3g
                    fenetre1.chiffre4.Text = chiffre1d
                    fenetre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = ":"
                End If
            End If

            ' The third row applies the same rules to chiffre4b against chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre5.Text = chiffre4b
                    fenetre1.chiffre6.Text = chiffre1h
                    fenetre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows / for both operands and its result, and its result box
            ' is disabled.
            If trd1 = 0 Then
                fenetre1.chiffre3.Text = "/"
                fenetre1.chiffre4.Text = "/"
                fenetre1.resultat2.Text = "/"
                fenetre1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                fenetre1.chiffre5.Text = "/"
                fenetre1.chiffre6.Text = "/"
                fenetre1.resultat3.Text = "/"
                fenetre1.resultat3.Enabled = False
            End If


            ' When only the anchor row is present, the total box is also shown as / and disabled.
            ' One extra row is enough to keep the total active.
            If trd1 = 0 And trh1 = 0 Then
                fenetre1.total.Text = "/"
                fenetre1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label of an active row is prefixed with
            ' nombrechiffre followed by " x"; for example, 3 shows "3 x". Labels of rows shown as
            ' / are not touched.
            If chiffremultiple = 1 Then

                fenetre1.m1.Text = nombrechiffre & " x"
                fenetre1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    fenetre1.m3.Text = nombrechiffre & " x"
                    fenetre1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    fenetre1.m5.Text = nombrechiffre & " x"
                    fenetre1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        '########################################################################
        'gestion du calcul lorsqu'il y a un chiffre à gauche seulement
        '########################################################################
        If trg1 = 0 Then
            ' The second phase is reached only when the first phase found no anchor. The same
            ' odd-suffix anchors are scanned, now for a spot 30 to the left of an anchor, using
            ' the anchor's g edge.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same ±10 window is used, centred on ctrl.Left - 30. An
                                ' anchor at Left 100 and Top 200 accepts a piece with Left 60 to
                                ' 80 and Top 190 to 210, which then moves to Left 70, Top 200.
                                If triangle42_6.Top - ctrl.Top <= 10 And triangle42_6.Top - ctrl.Top >= -10 And triangle42_6.Left - (ctrl.Left - 30) <= 10 And triangle42_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' As with every g edge in this handler, only colours 1 and 4
                                    ' pass.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g becomes the anchor's operand in the first row
                                        ' of this phase's window, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle42_6.Top = ctrl.Top
                                        triangle42_6.Left = ctrl.Left - 30
                                        triangle42_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and is neither reset nor read
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next ctrl


                Next b
            Next a
            'si il ya un chiffre dans le triangle de droite

            If trg2 = 1 Then

                ' This is the neighbour check exactly 30 to the left of the snapped piece, using
                ' its d edge. Any colour from 1 to 4 passes and fills chiffre3d for the second
                ' row.
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle42_6.Left - 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            ' A failing neighbour colour undoes the left-side snap
                                            ' and leaves before the overlap test and window.
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c
            End If
            'si il ya un chiffre à gauche
            If trg2 = 1 Then

                ' The upper neighbour must sit exactly 53 above at the same Left. Its b edge must
                ' be colour 2 or 4, and it feeds chiffre4b for the third row.
                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle42_6.Top - 53 = ctrl3.Top And triangle42_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl3

                    Next g
                Next f
            End If

            ' This repeats the first phase's overlap test against placed even-suffix pieces, now
            ' at the left-side position.
            For h = 1 To 61 Step 1

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
                                    triangle42_6.Enabled = True
                                    triangle42_6.Top = triangle42_1.Top
                                    triangle42_6.Left = triangle42_1.Left
                                    triangle42_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' The rows for this phase are chiffre2g against chiffre1d, chiffre3d against
            ' chiffre1g, and chiffre4b against chiffre1h. Each uses the same per-operation
            ' ordering as the first window.
            If trg2 = 1 Then
                Dim fenetre2 As New calculseul
                fenetre2.Show()
                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: with chiffre2g = 9 and chiffre1d = 7 the row shows
                    ' 9 - 7, and with chiffre2g = 4 it shows 7 - 4.
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own random draw, so the rows of one window may order
                    ' their pairs differently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = ":"
                End If

                ' The second row is filled only when a d-edge neighbour passed the check above.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only when the upper b-edge neighbour passed.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4b
                        fenetre2.chiffre6.Text = chiffre1h
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If

                ' The / rows and the disabled total follow the same rules as in the first window.
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If



                ' The multiplier prefixes follow the same rule as in the first window.
                If chiffremultiple = 1 Then

                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' The third phase runs only if neither side snap matched. The piece is placed 53 below an
        ' anchor at the same Left, using the anchor's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window test applies to Top - ctrl.Top - 53 and to Left -
                                ' ctrl.Left. An anchor at Top 200, Left 100 accepts a piece with
                                ' Top 243 to 263 and Left 90 to 110, which then moves to Top 253,
                                ' Left 100.
                                If triangle42_6.Top - ctrl.Top - 53 <= 10 And triangle42_6.Top - ctrl.Top - 53 >= -10 And triangle42_6.Left - ctrl.Left <= 10 And triangle42_6.Left - ctrl.Left >= -10 Then
                                    ' A b edge again accepts only colours 2 and 4. Any other code
                                    ' sends the piece back without a window.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre2b becomes the anchor's operand for the first row
                                        ' of this phase, paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle42_6.Top = ctrl.Top + 53
                                        triangle42_6.Left = ctrl.Left
                                        triangle42_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next ctrl


                Next b
            Next a
            'si il ya un chiffre à gauche
            If trg3 = 1 Then

                ' For a piece placed below an anchor, the first neighbour is exactly 30 to its
                ' left, with a d edge of any colour from 1 to 4, and it fills chiffre3d.
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle42_6.Left - 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c
            End If
            'si il ya un chiffre à gauche
            If trg3 = 1 Then

                ' The second neighbour is exactly 30 to the right, with a g edge of colour 1 or 4,
                ' and it fills chiffre4g.
                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle42_6.Left + 30 = ctrl3.Left And triangle42_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' chiffre4g is paired with chiffre1d in the third row
                                            ' of this phase's window.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If

            ' The same overlap test against placed even-suffix pieces is run, now at the position
            ' below the anchor.
            For h = 1 To 61 Step 1

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And ctrl4.Name <> "triangle42_6" Then
                                    triangle42_6.Enabled = True
                                    triangle42_6.Top = triangle42_1.Top
                                    triangle42_6.Left = triangle42_1.Left
                                    triangle42_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' The rows for this phase are chiffre2b against chiffre1h, chiffre3d against
            ' chiffre1g, and chiffre4g against chiffre1d, each using the same ordering rules per
            ' operation.
            If trg3 = 1 Then
                Dim fenetre3 As New calculseul
                fenetre3.Show()
                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2b
                    fenetre3.chiffre2.Text = chiffre1h
                    fenetre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is an independent random draw for the first row of this window.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = ":"
                End If
                ' The second row appears only when the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ":"
                    End If
                End If
                ' The third row appears only when the right neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4g
                        fenetre3.chiffre6.Text = chiffre1d
                        fenetre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are shown as /, and the total is disabled when both are missing, as
                ' in the other two windows.
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If


                ' The multiplier prefixes are applied to the anchor row and to any row that found
                ' a neighbour.
                If chiffremultiple = 1 Then

                    fenetre3.m1.Text = nombrechiffre & " x"
                    fenetre3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        fenetre3.m3.Text = nombrechiffre & " x"
                        fenetre3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        fenetre3.m5.Text = nombrechiffre & " x"
                        fenetre3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' No phase snapped, so the piece returns to triangle42_1's position. Because each phase
        ' runs only when the earlier ones failed, at most one of trg1, trg2 and trg3 can be 1 at
        ' this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_6.Top = triangle42_1.Top
            triangle42_6.Left = triangle42_1.Left
        End If

        ' A flag can still be 1 here only if every neighbour and overlap check passed, since every
        ' rejection exits earlier. compteurtriangle therefore rises by one per accepted drop, and
        ' its value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
