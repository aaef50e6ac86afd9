' Handles the mouse release of the draggable piece triangle52_6 in Panel1 by trying to snap it
' against an already locked odd-numbered piece: first to that piece's right, then to its left,
' then below it, each attempt running only when the earlier ones placed nothing. A snap needs the
' touching side's couleur code to be allowed, and the piece's own side values 2, 6 and 4 are then
' paired with the neighbor values obtained through chiffrage. After a snap, exact neighbors 30 px
' to a side or 53 px above are checked the same way, and a locked even-numbered piece on the very
' same spot refuses the drop. A calculseul form then shows up to three operations built from the
' shared operation, chiffremultiple and nombrechiffre values, and compteurtriangle counts each
' accepted placement. Every rejected match returns the piece to triangle52_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the mouse is released on triangle52_6. The outcome is one of three: a swap back to
    ''' triangle52_1 on right-click, a snap followed by a calculseul form, or a return to
    ''' triangle52_1's position. Every rejection leaves through Exit Sub, so nothing after it runs,
    ''' including the counter at the end.
    ''' </summary>
    Private Sub triangle52_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_6.MouseUpEvent
        ' One calculseul form per attachment mode: calcul for the right-hand snap, calcul1 for the
        ' left-hand snap and calcul2 for the snap below. At most one is created per call, because
        ' each later mode needs the earlier flags to be 0.
        Dim calcul As calculseul
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        ' Button value 2 is the right mouse button. The piece is hidden and triangle52_1 is shown
        ' on top in its place, with no placement attempt.
        If e.button = 2 Then
            triangle52_6.Visible = False
            triangle52_1.Visible = True
            triangle52_1.BringToFront()
            Exit Sub
        End If
        ' Clears the shared _mouseDown flag only for a left-button release; other buttons leave it
        ' as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine shared flags must start at 0 on every release. trg1, trg2 and trg3 mark which
        ' attachment mode succeeded, and the d and h flags mark a second and third neighbor for
        ' that mode. Stale 1s from an earlier drop would open extra rows or skip modes.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values of this piece's g, d and h sides, meaning left, right and top as the
        ' position checks below show. Each is paired with the value on the neighbor side it
        ' touches when the operations are displayed.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1h = 4
        ' Right-hand mode scans the names triangle1_1 to triangle61_5 with odd suffixes only. For
        ' each name it walks Panel1.Controls to find the control with that name, and names with no
        ' control are skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Only locked pieces (Enabled False) serve as anchors. The dropped piece's
                        ' Top must also be above socle1.Top minus one piece height, so a drop over
                        ' the base area never snaps.
                        If ctrl.Enabled = False And triangle52_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the 8-letter prefix, so triangle12_3
                            ' gives couleur1 = coul12_3d, naming that anchor's right side.
                            ' couleur_triangle is then called, and couleur is tested after it.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must be within 10 px, both vertically and horizontally, of
                            ' the spot 30 px to the anchor's right. Example: an anchor at Top 100,
                            ' Left 200 gives the spot (100, 230). A drop at (106, 223) differs by
                            ' 6 and -7 and matches; a drop at Left 218 differs by -12 and is
                            ' ignored.
                            If ((triangle52_6.Top - ctrl.Top) <= 10 And (triangle52_6.Top - ctrl.Top) >= -10 And (triangle52_6.Left - (ctrl.Left + 30)) <= 10 And (triangle52_6.Left - (ctrl.Left + 30)) >= -10) Then
                                ' Codes 1 to 4 are all accepted on an anchor's right side. Any
                                ' other code sends the piece back at once, without trying the
                                ' other modes.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same side, and chiffrage is called before
                                    ' chiffred is copied into chiffre2d, the value that faces this
                                    ' piece's chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot matters, because the neighbor
                                    ' checks below compare positions with = and no tolerance.
                                    triangle52_6.Top = ctrl.Top
                                    triangle52_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as locked, which is the state
                                    ' every scan uses to recognise placed pieces.
                                    triangle52_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle52_1's position is the return spot used by every
                                    ' rejection path in this handler.
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece placed, looks for a locked odd-numbered piece exactly 30 px to its right.
        ' That piece's g side then faces chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the piece was just snapped; a
                                ' neighbor that is off by even 1 px is not seen.
                                If (triangle52_6.Left + 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top) Then
                                    ' Only codes 1 and 4 are accepted on a neighbor's left side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Any other code sends the piece home and re-enables it,
                                        ' undoing the lock set by the snap.
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        triangle52_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a locked odd-numbered piece with the same Left, exactly 53 px above. Its b
        ' side faces chiffre1h, and only codes 3 or 4 are accepted; any other code sends the piece
        ' home unlocked.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle52_6.Top - 53 = ctrl3.Top And triangle52_6.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        triangle52_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'verrouilages 1 triangle
        For h = 1 To 61
            ' Overlap check over even-suffixed names: if a locked even-numbered piece sits at
            ' exactly the same Top and Left, the drop is refused. It runs even when trg1 is 0, so
            ' an unplaced drop landing exactly on such a piece returns before the left and below
            ' modes are tried.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If ctrl4.Enabled = False Then
                            ' triangle52_6 itself has an even suffix and is now disabled. Without
                            ' this name test, every successful snap would match itself and be
                            ' undone.
                            If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                triangle52_6.Enabled = True
                                triangle52_6.Top = triangle52_1.Top
                                triangle52_6.Left = triangle52_1.Left
                                triangle52_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        'affichage résultat en pensée
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful right-hand snap, and
            ' its chiffre, signe, resultat, total and m controls are filled directly from here.
            calcul = New calculseul
            calcul.Show()
            ' operation picks the sign: 1 is addition in fixed order, 2 subtraction, 3
            ' multiplication with a random order, and 4 division. Any other value leaves the first
            ' row's fields as the form created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. Example: chiffre2d 5 and chiffre1g 2
                ' show 5 - 2, and chiffre2d 1 shows 2 - 1. Equal values take the Else branch,
                ' which shows the same pair.
                If (chiffre2d > chiffre1g) Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int yields 1 or 2. That choice decides which factor is written first,
                ' and Randomize reseeds from the system timer before each draw.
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
                ' Division also puts the larger value first, the same rule as subtraction.
                If (chiffre2d > chiffre1g) Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbor was found. It pairs
            ' chiffre3g with this piece's chiffre1d under the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre3g > chiffre1d) Then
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
                    If (chiffre3g > chiffre1d) Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when a piece above was found, and it pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre4b > chiffre1h) Then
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
                    If (chiffre4b > chiffre1h) Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbor are shown as / and their result box is disabled, so only rows
            ' holding a real pair can be answered.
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
            ' When neither extra row is filled, total is also shown as / and disabled, leaving
            ' only the first row active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row gets nombrechiffre followed by x in both
            ' of its m labels. Rows shown as / get no prefix.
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
        ' Left-hand mode is tried only when no right-hand snap happened. The piece goes 30 px to
        ' the left of a locked odd-numbered anchor, so its d side, chiffre1d, faces the anchor's g
        ' side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If ctrl.Enabled = False And triangle52_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Uses the same 10 px tolerance, measured from ctrl.Left - 30.
                                ' Example: an anchor at (100, 200) gives the spot (100, 170). A
                                ' drop at (95, 178) differs by -5 and 8 and snaps to (100, 170).
                                If ((triangle52_6.Top - ctrl.Top) <= 10 And (triangle52_6.Top - ctrl.Top) >= -10 And (triangle52_6.Left - (ctrl.Left - 30)) <= 10 And (triangle52_6.Left - (ctrl.Left - 30)) >= -10) Then
                                    ' An anchor's left side accepts only codes 1 and 4, the same
                                    ' rule used for a right-hand neighbor in the first mode.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_6.Top = ctrl.Top
                                        triangle52_6.Left = ctrl.Left - 30
                                        triangle52_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared flag set to 1 only on a left-hand
                                        ' snap. This handler never resets it, so it stays 1 on
                                        ' later releases.
                                        gauche = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a locked odd-numbered piece exactly 30 px to the left. Its d side faces
            ' chiffre1g, and codes 1 to 4 are all accepted there.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle52_6.Left - 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a piece exactly 53 px above, using its b side and codes 3 or 4, paired
            ' with chiffre1h. This is the same check as in the right-hand mode and writes the same
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle52_6.Top - 53 = ctrl3.Top And triangle52_6.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'verrouilages 2 triangles
            For h = 1 To 61
                ' Applies the same overlap refusal and self-exclusion as the right-hand mode. It
                ' runs even when trg2 is 0, and a refusal here skips the below mode.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                    triangle52_6.Enabled = True
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    triangle52_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            'affichage résultat en pensée 2 triangles
            If trg2 = 1 Then
                ' Rows for the left-hand snap: chiffre2g with chiffre1d first, chiffre3d with
                ' chiffre1g second when trd2 is 1, and chiffre4b with chiffre1h third when trh2 is
                ' 1. All follow the operation rules of the first form.
                calcul1 = New calculseul
                calcul1.Show()
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and, further down, division put the larger value first, as in
                    ' the right-hand rows.
                    If (chiffre2g > chiffre1d) Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2g > chiffre1d) Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If
                ' The second row comes from the neighbor on the left, whose d value meets this
                ' piece's g value.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If
                ' The third row comes from the piece above, as in the right-hand mode.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4b > chiffre1h) Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre4b > chiffre1h) Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If

                ' Empty rows and the total are marked / and disabled in the same way as for
                ' calcul.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If
                ' Multiplier labels follow the same chiffremultiple rule, keyed to trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Below mode is tried only when neither side snap happened. The piece goes 53 px under a
        ' locked odd-numbered anchor, so its top value, chiffre1h, faces the anchor's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            ' As in the other modes, the drop position itself must be above
                            ' socle1.Top minus one piece height.
                            If ctrl.Enabled = False And triangle52_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance is measured from ctrl.Top + 53. Example: an anchor at
                                ' (100, 200) gives the spot (153, 200). A drop at (160, 195)
                                ' differs by 7 and -5 and snaps; a drop at Top 165 differs by 12
                                ' and is ignored.
                                If ((triangle52_6.Top - ctrl.Top - 53) <= 10 And (triangle52_6.Top - ctrl.Top - 53) >= -10 And (triangle52_6.Left - ctrl.Left) <= 10 And (triangle52_6.Left - ctrl.Left) >= -10) Then
                                    ' Only codes 3 and 4 are accepted on the anchor's b side, the
                                    ' same rule used for a piece above in the other modes.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly 53 px lower with the
                                        ' same Left, so the exact-position neighbor checks that
                                        ' follow line up.
                                        triangle52_6.Top = ctrl.Top + 53
                                        triangle52_6.Left = ctrl.Left
                                        triangle52_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a neighbor exactly 30 px to the left, using its d side and codes 1 to 4,
            ' paired with chiffre1g in the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle52_6.Left - 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a neighbor exactly 30 px to the right, using its g side and codes 1 or 4.
            ' In this mode it fills the third row, so trh3 and chiffre4g stand for a side neighbor
            ' rather than a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle52_6.Left + 30 = ctrl3.Left And triangle52_6.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'verrouilages 3 triangles
            For h = 1 To 61
                ' Applies the same overlap refusal for the below mode, again excluding the piece's
                ' own name.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If ctrl4.Enabled = False Then
                                If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                    triangle52_6.Enabled = True
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    triangle52_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            'affichage résultat en pensée 3 triangles
            If trg3 = 1 Then
                ' Rows for the snap below: chiffre2b with chiffre1h first, chiffre3d with
                ' chiffre1g second, and chiffre4g with chiffre1d third. Sign and ordering follow
                ' the same operation rules.
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2b
                    calcul2.chiffre2.Text = chiffre1h
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre2b > chiffre1h) Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If (chiffre2b > chiffre1h) Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' The second row exists only when the left neighbor was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre3d > chiffre1g) Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre3d > chiffre1g) Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs the right-hand neighbor's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4g
                        calcul2.chiffre6.Text = chiffre1d
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If (chiffre4g > chiffre1d) Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If (chiffre4g > chiffre1d) Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Unfilled rows and the total are shown as / and disabled, keyed to trd3 and trh3.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' Multiplier labels for the rows that hold a pair.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' When no mode snapped, the piece goes back to triangle52_1's position. It was never
        ' disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_6.Top = triangle52_1.Top
            triangle52_6.Left = triangle52_1.Left
        End If
        ' At most one of the three flags can be 1, so compteurtriangle rises by exactly one per
        ' accepted placement, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
