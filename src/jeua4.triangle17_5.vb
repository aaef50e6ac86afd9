' Handles the release of the draggable piece triangle17_5 on Panel1. It tries to snap the piece
' beside or on top of a piece already placed, checks the colour code of each touching edge, and on
' success opens one calculseul exercise window. Each row of that window pairs one of this piece's
' edge numbers with the facing number of a neighbour, under the current operation. Three placement
' attempts run in priority order: to a neighbour's right, to its left, then above it. The
' trg/trd/trh flags make the attempts exclusive, and any rejection sends the piece back to
' triangle17_2's position. The helpers talk through shared fields: couleur1 is set before
' couleur_triangle and couleur is read after it, and chiffre is set before chiffrage and chiffred,
' chiffreg or chiffreh is read after it.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. In this ActiveX event, button 1 is the left
    ''' button and button 2 the right one. All the work happens through shared fields, so the order
    ''' of steps matters. Flags are reset first. Then a snap attempt sets trg1, trg2 or trg3. Then
    ''' the side and vertical neighbours are checked, then overlaps are checked. Only after all of
    ''' that is a form built and the counter raised.
    ''' </summary>
    Private Sub triangle17_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_5.MouseUpEvent
        ' One variable per placement branch. The branches exclude each other through trg1 and
        ' trg2, so at most one calculseul window opens per release.
        Dim form As calculseul
        Dim form2 As calculseul
        Dim form3 As calculseul
        ' The right button swaps this piece for triangle17_6. The placement checks below do not run
        ' for triangle17_5 afterwards.
        If e.button = 2 Then
            triangle17_5.Visible = False
            triangle17_6.Visible = True
            triangle17_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 still goes
        ' through placement but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        '*****                                            cote gauche  *********************************                                       
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of triangle17_5: g is its left edge, d its right edge and b its
        ' bottom. Each is later shown against the number on the neighbour edge it touches.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 4

        ' Builds every even-suffixed name from triangle1_2 to triangle61_6 and looks each one up
        ' with a full pass over Panel1.Controls. The loop variables are not declared here, so they
        ' are shared state.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed, since this handler disables a
                        ' piece when it snaps. The height filter keeps only pieces whose Top is
                        ' above socle1 by more than one piece height. For example, with socle1.Top
                        ' 500 and a height of 50, only Top values below 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix. For
                            ' "triangle12_4" this gives "12_4", so couleur1 becomes "coul12_4d",
                            ' which names that neighbour's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels in both directions of the slot 30
                            ' pixels to the right of the neighbour. For example, with the
                            ' neighbour at Left 100 and Top 200, a drop at Left 137 and Top 205
                            ' gives offsets 7 and 5, so it snaps to Left 130 and Top 200.
                            If triangle17_5.Top - ctrl.Top <= 10 And triangle17_5.Top - ctrl.Top >= -10 And triangle17_5.Left - (ctrl.Left + 30) <= 10 And triangle17_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's right edge must carry code 3 or 4. Code 4 is
                                ' accepted by every edge check in this handler. A mismatch aborts
                                ' the whole release, so no other branch, form or counter update
                                ' runs.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name just placed in chiffre, and
                                    ' chiffred holds the neighbour's right-edge number afterwards.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour and overlap tests use plain equality such as Left
                                    ' + 30 and Top + 53.
                                    triangle17_5.Top = ctrl.Top
                                    triangle17_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed for later scans. The
                                    ' scan does not stop here, so a later qualifying control can
                                    ' snap it again and overwrite chiffre2d.
                                    triangle17_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle17_2's position serves as this piece's home slot.
                                    ' Exiting here leaves no window open and the counter
                                    ' unchanged.
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*******************     verif si autre triangle deja la sur deuxieme ligne   *******************
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix g names that neighbour's left edge, which faces this
                                ' piece's right edge, so its number is later paired with
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle17_5.Left + 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                    ' A left edge needs code 1 or 4. A mismatch also rejects a
                                    ' drop that had already snapped.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        ' The piece was disabled when it snapped, so it must be
                                        ' re-enabled here or it would still count as placed while
                                        ' sitting back at home.
                                        triangle17_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '*******************     verif si autre triangle deja la sur troisieme ligne   *******************
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle17_5.Top + 53 = ctrl3.Top And triangle17_5.Left = ctrl3.Left Then
                                    ' A top edge needs code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        triangle17_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard over the odd suffixes 1, 3 and 5, the same family as triangle17_5. It runs
        ' whether or not a snap happened. A placed piece at exactly this position sends the piece
        ' home and re-enables it.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, because after
                            ' snapping it is disabled and sits at its own coordinates.
                            If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                triangle17_5.Enabled = True
                                triangle17_5.Top = triangle17_2.Top
                                triangle17_5.Left = triangle17_2.Left
                                triangle17_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '************************************        verif si triangle formant multiple            **************************
        If trg1 = 1 Then
            ' Row 1 is always filled, row 2 only when trd1 is 1 and row 3 only when trh1 is 1. The
            ' numbers are written straight into Text, relying on Visual Basic's implicit
            ' conversion to string.
            form = New calculseul
            form.Show()
            ' operation selects the exercise: 1 add, 2 subtract, 3 multiply, 4 divide. Any other
            ' value still shows the window but leaves row 1's operands and sign as the form sets
            ' them.
            If operation = 1 Then
                form.chiffre1.Text = chiffre2d
                form.chiffre2.Text = chiffre1g
                form.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first so the difference is never negative. For example,
                ' chiffre2d 3 and chiffre1g 5 gives "5 - 3". Equal values take the Else branch,
                ' which gives the same result.
                If chiffre2d > chiffre1g Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd is in [0, 1), so 2 * Rnd() + 1 lies in [1,
                ' 3) and Int yields 1 or 2. A Rnd of 0.7 gives 2.4, so mul is 2 and the piece's
                ' own number is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                If mul = 1 Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' The larger number goes first, as for subtraction. For example, 2 and 5 gives "5
                ' : 2", which is not checked for exact division.
                If chiffre2d > chiffre1g Then
                    form.chiffre1.Text = chiffre2d
                    form.chiffre2.Text = chiffre1g
                Else
                    form.chiffre1.Text = chiffre1g
                    form.chiffre2.Text = chiffre2d
                End If
                form.signe1.Text = ":"
            End If

            '***********************************       idem deuxieme ligne       *********************************************
            If trd1 = 1 Then
                If operation = 1 Then
                    form.chiffre3.Text = chiffre3g
                    form.chiffre4.Text = chiffre1d
                    form.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                    If mul = 1 Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form.chiffre3.Text = chiffre3g
                        form.chiffre4.Text = chiffre1d
                    Else
                        form.chiffre3.Text = chiffre1d
                        form.chiffre4.Text = chiffre3g
                    End If
                    form.signe2.Text = ":"
                End If
            End If
            '***********************************       idem troisieme ligne       *********************************************
            If trh1 = 1 Then
                If operation = 1 Then
                    form.chiffre5.Text = chiffre4h
                    form.chiffre6.Text = chiffre1b
                    form.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                    If mul = 1 Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        form.chiffre5.Text = chiffre4h
                        form.chiffre6.Text = chiffre1b
                    Else
                        form.chiffre5.Text = chiffre1b
                        form.chiffre6.Text = chiffre4h
                    End If
                    form.signe3.Text = ":"
                End If
            End If
            ' A row with no contact gets "/" in every field, and its answer box is disabled so it
            ' cannot be answered.
            If trd1 = 0 Then
                form.chiffre3.Text = "/"
                form.chiffre4.Text = "/"
                form.resultat2.Text = "/"
                form.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form.chiffre5.Text = "/"
                form.chiffre6.Text = "/"
                form.resultat3.Text = "/"
                form.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are empty. A single-row exercise
            ' therefore has no total, while two or three rows keep it active.
            If trd1 = 0 And trh1 = 0 Then
                form.total.Text = "/"
                form.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a filled row gets the prefix
            ' nombrechiffre & " x". For example, nombrechiffre 3 shows "3 x". m1 and m2 are always
            ' set because row 1 always exists.
            If chiffremultiple = 1 Then
                form.m1.Text = nombrechiffre & " x"
                form.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form.m3.Text = nombrechiffre & " x"
                    form.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form.m5.Text = nombrechiffre & " x"
                    form.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '*********************************************************************************************
        '*********************************    deuxieme triangle      *************************************
        '*********************************************************************************************

        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The neighbour's left edge (suffix g) faces this piece's right
                                ' edge, so chiffre2g is later paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, centred on ctrl.Left - 30. With the
                                ' neighbour at Left 100, any drop Left from 60 to 80 snaps to 70,
                                ' provided Top is within 10 pixels.
                                If triangle17_5.Top - ctrl.Top <= 10 And triangle17_5.Top - ctrl.Top >= -10 And triangle17_5.Left - (ctrl.Left - 30) <= 10 And triangle17_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_5.Top = ctrl.Top
                                        triangle17_5.Left = ctrl.Left - 30
                                        triangle17_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '*******************     verif si autre triangle deja la sur deuxieme ligne   *******************
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_5.Left - 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*******************     verif si autre triangle deja la sur troisieme ligne   *******************
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle17_5.Top + 53 = ctrl3.Top And triangle17_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as in the first branch, run after this branch's checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                    triangle17_5.Enabled = True
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    triangle17_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '************************************        verif si triangle formant multiple            **************************
            If trg2 = 1 Then
                ' Row 1 pairs chiffre2g with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
                ' Otherwise the window is filled exactly like the first branch's.
                form2 = New calculseul
                form2.Show()
                If operation = 1 Then
                    form2.chiffre1.Text = chiffre2g
                    form2.chiffre2.Text = chiffre1d
                    form2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger number goes first. For example, chiffre2g 4 against chiffre1d 2
                    ' shows "4 - 2".
                    If chiffre2g > chiffre1d Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                    If mul = 1 Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form2.chiffre1.Text = chiffre2g
                        form2.chiffre2.Text = chiffre1d
                    Else
                        form2.chiffre1.Text = chiffre1d
                        form2.chiffre2.Text = chiffre2g
                    End If
                    form2.signe1.Text = ":"
                End If

                '***********************************       idem deuxieme ligne       *********************************************
                If trd2 = 1 Then
                    If operation = 1 Then
                        form2.chiffre3.Text = chiffre3d
                        form2.chiffre4.Text = chiffre1g
                        form2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                        If mul = 1 Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form2.chiffre3.Text = chiffre3d
                            form2.chiffre4.Text = chiffre1g
                        Else
                            form2.chiffre3.Text = chiffre1g
                            form2.chiffre4.Text = chiffre3d
                        End If
                        form2.signe2.Text = ":"
                    End If
                End If
                '***********************************       idem troisieme ligne       *********************************************
                If trh2 = 1 Then
                    If operation = 1 Then
                        form2.chiffre5.Text = chiffre4h
                        form2.chiffre6.Text = chiffre1b
                        form2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                        If mul = 1 Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form2.chiffre5.Text = chiffre4h
                            form2.chiffre6.Text = chiffre1b
                        Else
                            form2.chiffre5.Text = chiffre1b
                            form2.chiffre6.Text = chiffre4h
                        End If
                        form2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a contact are blanked and locked, as in the first branch.
                If trd2 = 0 Then
                    form2.chiffre3.Text = "/"
                    form2.chiffre4.Text = "/"
                    form2.resultat2.Text = "/"
                    form2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form2.chiffre5.Text = "/"
                    form2.chiffre6.Text = "/"
                    form2.resultat3.Text = "/"
                    form2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form2.total.Text = "/"
                    form2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    form2.m1.Text = nombrechiffre & " x"
                    form2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form2.m3.Text = nombrechiffre & " x"
                        form2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form2.m5.Text = nombrechiffre & " x"
                        form2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '*********************************************************************************************
        '*********************************    troisieme triangle      *************************************
        '*********************************************************************************************
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression is the piece's Top minus (ctrl.Top - 53), with a
                                ' window of 10 pixels. For example, with ctrl.Top 300 and Left
                                ' 100, a drop at Top 240 and Left 104 gives -7 and 4, so it snaps
                                ' to Top 247 and Left 100.
                                If triangle17_5.Top - ctrl.Top + 53 <= 10 And triangle17_5.Top - ctrl.Top + 53 >= -10 And triangle17_5.Left - ctrl.Left <= 10 And triangle17_5.Left - ctrl.Left >= -10 Then
                                    ' The neighbour's top edge (suffix h) needs code 2 or 4, and
                                    ' its number chiffre2h is paired with this piece's bottom
                                    ' chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle17_5.Top = ctrl.Top - 53
                                        triangle17_5.Left = ctrl.Left
                                        triangle17_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '*******************     verif si autre triangle deja la sur deuxieme ligne   *******************
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_5.Left - 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*******************     verif si autre triangle deja la sur troisieme ligne   *******************
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle17_5.Left + 30 = ctrl3.Left And triangle17_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard, applied at the snapped position above the neighbour.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                    triangle17_5.Enabled = True
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    triangle17_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '************************************        verif si triangle formant multiple            **************************
            If trg3 = 1 Then
                ' Row 1 shows the lower neighbour's number chiffre2h against chiffre1b. Row 2,
                ' when trd3 is 1, shows chiffre3d against chiffre1g.
                form3 = New calculseul
                form3.Show()
                If operation = 1 Then
                    form3.chiffre1.Text = chiffre2h
                    form3.chiffre2.Text = chiffre1b
                    form3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first. For example, chiffre2h 6 and chiffre1b 4 shows "6 - 4".
                    If chiffre2h > chiffre1b Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                    If mul = 1 Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        form3.chiffre1.Text = chiffre2h
                        form3.chiffre2.Text = chiffre1b
                    Else
                        form3.chiffre1.Text = chiffre1b
                        form3.chiffre2.Text = chiffre2h
                    End If
                    form3.signe1.Text = ":"
                End If

                '***********************************       idem deuxieme ligne       *********************************************
                If trd3 = 1 Then
                    If operation = 1 Then
                        form3.chiffre3.Text = chiffre3d
                        form3.chiffre4.Text = chiffre1g
                        form3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                        If mul = 1 Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = ":"
                    End If
                End If
                '***********************************       idem troisieme ligne       *********************************************
                If trh3 = 1 Then
                    ' Same pairing as the other third rows: chiffre4h against chiffre1b.
                    If operation = 1 Then
                        form3.chiffre5.Text = chiffre4h
                        form3.chiffre6.Text = chiffre1b
                        form3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) ' on donne à la variable mul une valeur aléatoire comprise entre 1 et 2
                        If mul = 1 Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and locked as in the other branches, and the total is
                ' locked when only row 1 is filled.
                If trd3 = 0 Then
                    form3.chiffre3.Text = "/"
                    form3.chiffre4.Text = "/"
                    form3.resultat2.Text = "/"
                    form3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form3.chiffre5.Text = "/"
                    form3.chiffre6.Text = "/"
                    form3.resultat3.Text = "/"
                    form3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form3.total.Text = "/"
                    form3.total.Enabled = False
                End If
                ' The same nombrechiffre prefix rule as in the first branch, limited to the rows
                ' this branch filled.
                If chiffremultiple = 1 Then
                    form3.m1.Text = nombrechiffre & " x"
                    form3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form3.m3.Text = nombrechiffre & " x"
                        form3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form3.m5.Text = nombrechiffre & " x"
                        form3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '******************* compteur triangle   ***************************
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If

        ' No branch snapped, so the piece goes back to triangle17_2's spot. It was never disabled
        ' on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_5.Top = triangle17_2.Top
            triangle17_5.Left = triangle17_2.Left
        End If
    End Sub

End Class
