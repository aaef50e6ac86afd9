' Handles the release of the draggable piece triangle22_6 on Panel1: it tries to dock the piece
' against pieces that are already fixed (disabled), then opens a calculseul window built from the
' numbers on the sides that touch. Three docking attempts run in priority order, and each later
' one runs only if the earlier ones set no tr flag: first with a fixed piece on the piece's left,
' then with one on its right, then with one above it. Each attempt snaps the piece, looks for
' exact neighbours on its other sides, rejects an overlap with a fixed even-suffixed piece, and
' fills up to three operand rows. Everything passes through form-level fields: the tr flags, the
' chiffre numbers, couleur1/couleur around couleur_triangle(), chiffre around chiffrage(), and
' operation, chiffremultiple and nombrechiffre, which are read here but never set. A failed drop
' sends the piece back to where triangle22_1 sits, and a successful one adds one to
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fires when a mouse button is released over triangle22_6, and e.button carries the button
    ''' code. Only codes 1 and 2 are tested, so a release with any other code skips both branches
    ''' and still runs the full docking logic below.
    ''' </summary>
    Private Sub triangle22_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_6.MouseUpEvent
        ' Button 2 swaps in triangle22_1 and button 1 ends the drag. The placement checks below do
        ' not run after a right release.
        If e.button = 2 Then
            ' The control is hidden before its sibling is shown, so only one of the pair is
            ' visible. BringToFront draws triangle22_1 above any overlapping Panel1 controls.
            triangle22_6.Visible = False
            triangle22_1.Visible = True
            triangle22_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Clearing _mouseDown marks the drag as over for button 1, and the placement logic
            ' below still runs for this release.
            _mouseDown = False
        End If
        ' Each tr flag records one contact found during this release. trg marks the main contact
        ' that snapped the piece, trd the second contact and trh the third. The suffix 1, 2 or 3
        ' tells which of the three attempts found it. All nine are zeroed so the tests and the
        ' window below reflect only this drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own numbers on its left (g), right (d) and top (h) sides. Each is
        ' paired with the number on the facing side of a neighbour; for example, chiffre1g = 5
        ' faces the d side of a piece sitting on the left.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 2


        ' First attempt: look for a fixed piece with an odd suffix (1, 3 or 5, in rows 1 to 61)
        ' that will sit on triangle22_6's left. Each candidate name is matched by scanning every
        ' control in Panel1, so names that have no control are skipped silently.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as fixed pieces. A drop is considered only
                        ' while triangle22_6's top is more than one triangle1_1 height above
                        ' socle1's top, so a lower drop finds no contact in this scan.
                        If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_3 gives coul7_3d. couleur1 has to be set before
                            ' couleur_triangle() because couleur is tested right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'determine a quel triangle j'ai à faire (droite ou gauche)
                            couleur_triangle()
                            ' Both offsets must lie within -10..10 pixels of the spot 30 pixels
                            ' right of ctrl. Example: ctrl at Left 100, Top 200 and a drop at Left
                            ' 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5, so the piece
                            ' snaps to Left 130, Top 200.
                            If triangle22_6.Top - ctrl.Top <= 10 And triangle22_6.Top - ctrl.Top >= -10 And triangle22_6.Left - (ctrl.Left + 30) <= 10 And triangle22_6.Left - (ctrl.Left + 30) >= -10 Then 'Determine la couleur du triangle de droite
                                ' On a neighbour's d side only couleur 2 or 4 is accepted. The
                                ' value 4 is accepted on every side in this handler. Any other
                                ' value at a touching position sends the piece back at once.
                                If couleur = 2 Or couleur = 4 Then 'permet d'autoriser la position si les cotes collent avant de savoir ce que contient le triangle
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage() 'cherche le chiffre à prendre en compte
                                    ' chiffrage() follows the same order as couleur_triangle():
                                    ' chiffre is set, the call is made, then chiffred is read back
                                    ' into chiffre2d.
                                    chiffre2d = chiffred
                                    triangle22_6.Top = ctrl.Top
                                    triangle22_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as fixed, which is the same
                                    ' test every scan in this handler applies to other pieces.
                                    triangle22_6.Enabled = False
                                    ' The scan carries on after a match. If another candidate also
                                    ' falls inside the window, the piece is moved again, and the
                                    ' last match in scan order is kept.
                                    trg1 = 1
                                Else
                                    ' A touching side with the wrong colour returns the piece to
                                    ' triangle22_1's position and leaves the handler without a
                                    ' window or a count. The piece's Enabled state is not changed
                                    ' on this path.
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second contact for attempt 1: a fixed odd-suffixed piece whose Left is exactly 30 pixels
        ' right of the snapped piece, at the same Top. Once the piece has snapped, exact equality
        ' replaces the ±10 window.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'determine si le triangle a ete place au bon endroit
                                ' Here the neighbour's g side is looked up, so triangle5_1 gives
                                ' coul5_1g. That side faces the piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'determine a quel triangle j'ai à faire (droite ou gauche)
                                couleur_triangle()
                                If triangle22_6.Left + 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then
                                    ' Only couleur 1 or 4 is accepted on a g side. The number read
                                    ' back goes into chiffre3g for row 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejected extra contact also re-enables the piece,
                                        ' undoing the Enabled = False set when it snapped, so it
                                        ' no longer counts as fixed in these scans.
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        triangle22_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Third contact for attempt 1: a fixed odd-suffixed piece exactly 53 pixels above, at the
        ' same Left, whose b side must show couleur 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'determine a quel traingle j'ai à faire (droite ou gauche)
                                couleur_triangle()
                                If (triangle22_6.Top - 53) = ctrl3.Top And triangle22_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The bottom number of the piece above is kept in
                                        ' chiffre4b for row 3, where it faces chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        triangle22_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: a fixed even-suffixed piece (2, 4 or 6) at exactly the same Top and Left
        ' means the slot is taken. triangle22_6 is excluded by name because it is even-suffixed
        ' too and, once disabled by the snap, would match itself. The guard runs before the window
        ' opens, so an occupied slot produces neither a window nor a count.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle22_6") Then
                                triangle22_6.Enabled = True
                                triangle22_6.Top = triangle22_1.Top
                                triangle22_6.Left = triangle22_1.Left
                                triangle22_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise window for attempt 1. Show is modeless, so the window appears and
        ' its fields are filled in afterwards. Row 1 always holds the main contact: the left
        ' neighbour's right number chiffre2d against the piece's left number chiffre1g.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation picks the exercise. With 1 the neighbour's number comes first. With 2 and
            ' 4 the larger number comes first. With 3 the order is random. Any other value leaves
            ' row 1's operands and sign unset. Example: chiffre2d = 3 with operation 2 gives 5 -
            ' 3, because 3 > 5 is false.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2, because Rnd returns a value in [0, 1). A
                ' result of 1 keeps the neighbour's number first, and 2 swaps the pair.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' When the two numbers are equal, the Else branch puts the piece's own number
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's left number chiffre3g with the piece's right
            ' number chiffre1d. It follows the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the upper neighbour's bottom number chiffre4b with the piece's top
            ' number chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If

            ' A row with no contact is filled with "/", and its result box is disabled so only
            ' real pairs can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' When only the main contact exists, the total box is disabled as well. With two or
            ' three rows it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of an existing row gets nombrechiffre
            ' followed by " x"; for example, 10 gives "10 x". m1 and m2 are always filled, and m3
            ' to m6 only when their row exists.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when the first found no contact: the piece docks 30 pixels
        ' left of a fixed piece that will sit on its right, against that piece's g side (couleur 1
        ' or 4).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'determine a quel triangle j'ai à faire (droite ou gauche)
                                couleur_triangle()
                                ' Example: ctrl at Left 100 puts the target at Left 70. A drop at
                                ' Left 62 gives 62 - 70 = -8, inside the window, so the piece
                                ' snaps to 70 at ctrl's Top.
                                If triangle22_6.Top - ctrl.Top <= 10 And triangle22_6.Top - ctrl.Top >= -10 And triangle22_6.Left - (ctrl.Left - 30) <= 10 And triangle22_6.Left - (ctrl.Left - 30) >= -10 Then 'Determine la couleur du triangle de droite
                                    If couleur = 1 Or couleur = 4 Then 'permet d'autoriser la position si les cotes collent avant de savoir ce que contient le triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() 'cherche le chiffre à prendre en compte
                                        chiffre2g = chiffreg
                                        triangle22_6.Top = ctrl.Top
                                        triangle22_6.Left = ctrl.Left - 30
                                        triangle22_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second contact, attempt 2: a fixed piece exactly 30 pixels left of the snapped
            ' piece, at the same Top. Its d side must show couleur 2 or 4, and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'determine si le triangle a ete place au bon endroit
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'determine a quel triangle j'ai à faire (droite ou gauche)
                                    couleur_triangle()
                                    If triangle22_6.Left - 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third contact, attempt 2: a fixed piece exactly 53 pixels above, at the same Left,
            ' with b colour 3 or 4. It reuses chiffre4b, as in attempt 1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'determine a quel traingle j'ai à faire (droite ou gauche)
                                    couleur_triangle()
                                    If (triangle22_6.Top - 53) = ctrl3.Top And triangle22_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard is rerun at the position attempt 2 may have snapped to. If the
            ' piece did not snap here, it still checks the drop position before attempt 3 is
            ' reached.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle22_6") Then
                                    triangle22_6.Enabled = True
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    triangle22_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Attempt 2's window: row 1 is the right neighbour's left number chiffre2g against the
            ' piece's right number chiffre1d, row 2 is chiffre3d against chiffre1g, and row 3 is
            ' chiffre4b against chiffre1h.
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division puts the larger number first. For example, chiffre2g = 2 against
                    ' chiffre1d = 6 shows 6 : 2, and equal numbers put chiffre1d first through the
                    ' Else branch.
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = ":"
                    End If

                End If

                ' As in attempt 1, a missing row is shown as "/" and its result box is disabled.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If

                ' The total box stays open only when at least one extra row exists.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule as in attempt 1, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, only when neither side docked: the piece docks 53 pixels below a fixed
        ' piece at the same Left, its top meeting that piece's b side (couleur 3 or 4).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'determine a quel triangle j'ai à faire (droite ou gauche)
                                couleur_triangle()
                                ' Example: ctrl at Top 100, Left 40 and a drop at Top 160, Left 45
                                ' give 160 - 100 - 53 = 7 and 45 - 40 = 5, both within ±10, so the
                                ' piece snaps to Top 153, Left 40.
                                If triangle22_6.Top - ctrl.Top - 53 <= 10 And triangle22_6.Top - ctrl.Top - 53 >= -10 And triangle22_6.Left - ctrl.Left <= 10 And triangle22_6.Left - ctrl.Left >= -10 Then 'Determine la couleur du triangle de droite
                                    If couleur = 3 Or couleur = 4 Then 'permet d'autoriser la position si les cotes collent avant de savoir ce que contient le triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage() 'cherche le chiffre à prendre en compte
                                        chiffre2b = chiffreb
                                        triangle22_6.Top = ctrl.Top + 53
                                        triangle22_6.Left = ctrl.Left
                                        triangle22_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second contact, attempt 3: a fixed piece exactly 30 pixels to the left, at the same
            ' Top, checked on its d side. Its number goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'determine si le triangle a ete place au bon endroit
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'determine a quel triangle j'ai à faire (droite ou gauche)
                                    couleur_triangle()
                                    If triangle22_6.Left - 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The last contact of attempt 3 is a fixed piece on the right, checked on its g side.
            ' It is stored in trh3 and chiffre4g and shown in row 3 against chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'determine a quel triangle j'ai à faire (droite ou gauche)
                                    couleur_triangle()
                                    If triangle22_6.Left + 30 = ctrl3.Left And triangle22_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard is applied again at the position reached by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle22_6") Then
                                    triangle22_6.Enabled = True
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    triangle22_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Attempt 3's window: row 1 is the upper piece's bottom number chiffre2b against
            ' chiffre1h, row 2 is chiffre3d against chiffre1g, and row 3 is chiffre4g against
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' As in the other attempts, the random draw decides which of the pair comes
                    ' first for multiplication. Each row draws again, so the rows can differ.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If

                ' Row 3 here comes from a side neighbour, not from a piece above, so its operands
                ' are chiffre4g and the piece's right number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are shown as "/" with their result boxes disabled, as in the other
                ' attempts.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' When no attempt found a main contact, the piece returns to triangle22_1's position. No
        ' snap happened, so Enabled was not changed during this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_6.Top = triangle22_1.Top
            triangle22_6.Left = triangle22_1.Left
        End If

        ' A successful dock counts once, whichever attempt found it. compteur shows the running
        ' total, and compteurtriangle is assigned straight to its Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
