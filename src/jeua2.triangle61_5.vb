' Handles the mouse release of the triangle61_5 tile on the jeua2 form. A right click swaps it for
' triangle61_6; any other button tries the tile against tiles already fixed in Panel1 in up to
' three passes, one after another: to the right of a fixed tile, to its left, then above it. Each
' pass snaps the tile within a 10-pixel tolerance, checks the couleur value of each touching edge
' through couleur_triangle, reads edge numbers through chiffrage, and refuses overlaps; any
' refusal sends the tile back to triangle61_2's position and exits. After a successful snap a new
' calculseul form shows one arithmetic line per matched edge, built from operation,
' chiffremultiple and nombrechiffre, and compteur counts the placement.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle61_5. Only e.button values 1 and 2 are tested;
    ''' any other value goes through the placement passes as button 1 does, but without clearing
    ''' _mouseDown.
    ''' </summary>
    Private Sub triangle61_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_5.MouseUpEvent
        ' Each pass has its own variable for the exercise form. At most one form is created per
        ' call, because a later pass runs only when the earlier ones did not snap.
        Dim calculseul, calculseul1, calculseul2 As calculseul
        ' With e.button 2, triangle61_6 becomes the visible tile, and the rest of the handler does
        ' not run for triangle61_5.
        If e.button = 2 Then
            triangle61_5.Visible = False
            triangle61_6.Visible = True
            triangle61_6.BringToFront()
            ' Exiting here skips the flag resets below, so the trg, trd and trh values from the
            ' previous release are left as they were.
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are cleared on every release. trgN records that pass N snapped the tile,
        ' and trdN and trhN record further neighbours accepted in that pass. Every later test
        ' relies on these flags starting at 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers of this tile's own edges. chiffre1g is paired with a
        ' neighbour's chiffre2d or chiffre3d, chiffre1d with chiffre3g or chiffre2g, and chiffre1b
        ' with chiffre4h or chiffre2h when the calculseul lines are filled.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1b = 1


        ' Pass one looks for a fixed tile that this tile can sit 30 pixels to the right of. Only
        ' names ending in _2, _4 or _6 are built, for numbers 1 to 61.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each built name is found by scanning all of Panel1.Controls, so a name with no
                ' matching control is simply skipped. A control is compared only against the name
                ' built for it.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Candidates must be fixed, that is disabled, and their Top must be above
                        ' socle1's top minus one tile height. The neighbour checks further down do
                        ' not apply this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d". The suffix picks which
                            ' edge of ctrl is looked up; here it is d, the side this tile is
                            ' snapped against.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, because couleur is read right
                            ' after it returns.
                            couleur_triangle()
                            ' The tile's Top and Left must each be within 10 pixels of the slot 30
                            ' pixels right of ctrl. Example: ctrl at Left 100, Top 200 and the
                            ' tile released at Left 138, Top 195 gives 138 - 130 = 8 and 195 - 200
                            ' = -5. Both are in range, so the tile snaps to Left 130, Top 200.
                            If (triangle61_5.Top - ctrl.Top <= 10 And triangle61_5.Top - ctrl.Top >= -10) And (triangle61_5.Left - (ctrl.Left + 30) <= 10 And triangle61_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 3 or 4 lets a tile attach on this side. Any other
                                ' value refuses the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from chiffre, which here names the same edge
                                    ' as couleur1. Its result is picked up from chiffred.
                                    chiffrage()
                                    ' chiffre2d holds the neighbour's number until line one of the
                                    ' form is filled.
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates. The later neighbour and
                                    ' overlap tests depend on this, because they compare positions
                                    ' with plain equality.
                                    triangle61_5.Top = ctrl.Top
                                    triangle61_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as fixed, the same state every scan
                                    ' uses to recognise placed tiles.
                                    triangle61_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On refusal the tile jumps back to triangle61_2's position
                                    ' and the handler ends, so no form is shown and compteur is
                                    ' not changed.
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Pass one also looks for a second neighbour: a fixed tile exactly 30 pixels to the right
        ' at the same Top. Its g edge must have couleur 2 or 4; otherwise the whole drop is
        ' undone.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix reads the edge of ctrl2 that faces this tile's
                                ' right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here because the snap has already aligned
                                ' this tile to the 30-pixel horizontal spacing.
                                If (triangle61_5.Left + 30 = ctrl2.Left And triangle61_5.Top = ctrl2.Top) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g goes into line two of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        ' Re-enabling undoes the Enabled False set by the snap, so
                                        ' the tile no longer counts as fixed in later scans.
                                        triangle61_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Pass one then looks for a third neighbour: a fixed tile exactly 53 pixels below at the
        ' same Left, read on its h edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle61_5.Top + 53 = ctrl3.Top And triangle61_5.Left = ctrl3.Left) Then
                                    ' Every couleur value from 1 to 4 is accepted on this edge, so
                                    ' only a value outside that range refuses the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        ' chiffre4h is the number used in line three of the form.
                                        trh1 = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        triangle61_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: a fixed tile whose name ends in _1, _3 or _5 at exactly this Top and Left
        ' means the slot is already taken, so the drop is undone. This check runs even when
        ' nothing snapped in the pass.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out this tile itself. After a snap it is
                            ' disabled and would otherwise match its own position.
                            If (triangle61_5.Top = ctrl4.Top) And (triangle61_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle61_5") Then
                                triangle61_5.Enabled = True
                                triangle61_5.Top = triangle61_2.Top
                                triangle61_5.Left = triangle61_2.Left
                                triangle61_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Builds the exercise form for pass one, with one line per matched edge and operation
        ' choosing the sign. For + the neighbour's number comes first. For - and : the larger
        ' number comes first. For x the order is chosen at random.
        If trg1 = 1 Then
            calculseul = New calculseul
            ' Show is not modal, so the labels below are written into a form that is already
            ' visible.
            calculseul.Show()
            ' If operation is not 1 to 4, the first line's labels stay as the form itself sets
            ' them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Example: chiffre2d = 3 and chiffre1g = 6 makes the test false, so line one reads
                ' 6 - 3. Equal values take the Else branch and show the same number twice.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds the generator before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so mul is 1 or 2. For
                ' example, 0.3 gives Int(1.6) = 1 and 0.7 gives Int(2.4) = 2.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Whether the numbers
                ' divide evenly is not checked here.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Line two is filled only when the right-hand neighbour was accepted. Otherwise the
            ' trd1 = 0 block below blanks it.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 2 against chiffre1d = 5 gives 5 - 2.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Line three pairs the number of the tile below with chiffre1b, using the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A line with no matched neighbour shows "/" in both operands and its result, and its
            ' result control is disabled.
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
            ' When only line one is active, the total control is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand gets nombrechiffre followed by " x"
            ' as a prefix. m1 and m2 are always set, because line one exists whenever this form is
            ' built.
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

        ' Pass two runs only when pass one did not snap. It repeats the scan for a slot 30 pixels
        ' to the left of a fixed tile, checked on that tile's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 puts the slot at Left 70. A
                                ' tile released at Left 62, Top 208 is off by -8 and 8, so it
                                ' snaps to Left 70, Top 200.
                                If (triangle61_5.Top - ctrl.Top <= 10 And triangle61_5.Top - ctrl.Top >= -10) And (triangle61_5.Left - (ctrl.Left - 30) <= 10 And triangle61_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' This side accepts couleur 2 or 4, the same values pass one
                                    ' requires of a g edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_5.Top = ctrl.Top
                                        triangle61_5.Left = ctrl.Left - 30
                                        triangle61_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is not cleared anywhere in
                                        ' this handler, so it stays 1 after later releases.
                                        gauche = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Pass two looks for a second neighbour: a fixed tile exactly 30 pixels to the left,
            ' accepted on its d edge with couleur 3 or 4. Its number chiffre3d is later paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle61_5.Left - 30 = ctrl2.Left And triangle61_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Pass two's third neighbour uses the same test as in pass one: a tile 53 pixels
            ' below, read on its h edge.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle61_5.Top + 53 = ctrl3.Top And triangle61_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap guard is the same as in pass one, now checking the position chosen by
            ' pass two.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle61_5.Top = ctrl4.Top) And (triangle61_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle61_5") Then
                                    triangle61_5.Enabled = True
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    triangle61_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for pass two. Line one pairs the neighbour's chiffre2g with chiffre1d, line two
            ' pairs chiffre3d with chiffre1g, and line three pairs chiffre4h with chiffre1b. The
            ' sign and ordering rules are the same as for pass one.
            If trg2 = 1 Then
                calculseul1 = New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 and chiffre1d = 5 gives 7 - 5; with chiffre2g = 4 it
                    ' gives 5 - 4.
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
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                ' Line two appears only if the left-hand neighbour was accepted in this pass.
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
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                ' Lines whose neighbour was not found in pass two are blanked with "/", and the
                ' total is blanked as well when both are missing.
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
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' The " x" prefixes follow the same rule as in pass one, using this pass's trd2
                ' and trh2.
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

        ' Pass three runs only when neither horizontal pass snapped. The slot is 53 pixels above a
        ' fixed tile in the same column, read on that tile's h edge, where couleur 1 to 4 are all
        ' accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' triangle61_5.Top - ctrl.Top + 53 is the tile's distance from the
                                ' slot at ctrl.Top - 53. Example: ctrl at Top 300, Left 120 and
                                ' the tile at Top 250, Left 126 gives 250 - 300 + 53 = 3 and 6, so
                                ' it snaps to Top 247, Left 120.
                                If (triangle61_5.Top - ctrl.Top + 53 <= 10 And triangle61_5.Top - ctrl.Top + 53 >= -10) And (triangle61_5.Left - ctrl.Left <= 10 And triangle61_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the number of the tile below, used in line
                                        ' one paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle61_5.Top = ctrl.Top - 53
                                        triangle61_5.Left = ctrl.Left
                                        triangle61_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Pass three's side neighbours: first a fixed tile 30 pixels to the left, read on its
            ' d edge with couleur 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle61_5.Left - 30 = ctrl2.Left And triangle61_5.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then a fixed tile 30 pixels to the right, read on its g edge with couleur 2 or 4.
            ' Either side match sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle61_5.Left + 30 = ctrl3.Left And triangle61_5.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard for the position chosen by pass three, using the same rule as the
            ' earlier passes.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle61_5.Top = ctrl4.Top) And (triangle61_5.Left = ctrl4.Left) And (ctrl4.Name <> "triangle61_5") Then
                                    triangle61_5.Enabled = True
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    triangle61_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for pass three. Line one pairs chiffre2h with chiffre1b. Lines two and three
            ' are filled from chiffre3d and chiffre4h, depending on trd3 and trh3.
            If trg3 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2h
                    calculseul2.chiffre2.Text = chiffre1b
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 8 against chiffre1b = 1 gives 8 - 1 or 8 : 1.
                    If chiffre2h > chiffre1b Then
                        calculseul2.chiffre1.Text = chiffre2h
                        calculseul2.chiffre2.Text = chiffre1b
                    Else
                        calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2h
                        calculseul2.chiffre2.Text = chiffre1b
                    Else
                        calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul2.chiffre1.Text = chiffre2h
                        calculseul2.chiffre2.Text = chiffre1b
                    Else
                        calculseul2.chiffre1.Text = chiffre1b
                        calculseul2.chiffre2.Text = chiffre2h
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' Line two pairs chiffre3d with chiffre1g, using the ordering rules of the earlier
                ' passes.
                If trd3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Lines with no matched neighbour are blanked with "/", as in the other passes.
                If trd3 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The " x" prefixes for line one are always set here. Lines two and three get them
                ' only when their flag is 1.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' A snap in any pass counts as one placed tile. The running total in compteurtriangle is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped and nothing was refused, so the tile still returns to triangle61_2's
        ' position. A drop away from any fixed tile is therefore undone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_5.Top = triangle61_2.Top
            triangle61_5.Left = triangle61_2.Left
        End If
    End Sub
End Class
