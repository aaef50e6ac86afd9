' Handles a mouse release on triangle18_1, a piece on Panel1 that a right-click swaps for its twin
' triangle18_2. On any other release it tries three anchoring branches in order. The first looks
' for an already placed piece to its left, the second for one to its right, and the third for one
' below. It snaps within 10 pixels onto a 30-pixel horizontal or 53-pixel vertical offset, and
' only when couleur_triangle gives an accepted colour for the touching side. After a snap it
' checks the other neighbours and any odd-suffixed piece on the same spot, and a refusal sends the
' piece back to triangle18_2's position and leaves the handler. A successful drop opens a
' calculseul form and adds one to the placement counter; the form pairs this piece's fixed side
' values with neighbour values read through chiffrage and is laid out by the operation code.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle18_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_1.MouseUpEvent
        ' couche, couche2 and couche3 each belong to one anchoring branch, and the branches
        ' exclude each other through trg1 and trg2, so at most one calculseul form opens per
        ' release.
        Dim couche As calculseul
        ' Button value 2 hides this piece and brings its twin triangle18_2 to the front. The
        ' snapping below does not run.
        If e.button = 2 Then

            triangle18_1.Visible = False
            triangle18_2.Visible = True
            triangle18_2.BringToFront()
            Exit Sub
        End If
        ' The right button has already left the handler above, so this runs for the left button;
        ' any other button value skips it but still goes through the snapping below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        Dim couche2 As calculseul
        Dim couche3 As calculseul
        ' The trg flags record which of the three branches snapped the piece, and the trd and trh
        ' flags record whether that branch also found a side neighbour or a neighbour below. All
        ' start at 0 so that the tests further down see only what this release finds.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own values on its g, d and b sides, set again on every call. The
        ' form shows each one beside the value of the neighbour touching that side: for example,
        ' chiffre1g appears next to the d value of a piece on the left.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 9
        ' This first scan builds the names triangle1_2 through triangle61_6, using even suffixes
        ' only. For each of those 183 names it walks every control in Panel1 to find the match, so
        ' only even-suffixed pieces can act as anchors.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height test keeps only
                        ' anchors whose Top is above socle1.Top minus one piece height. For
                        ' example, with socle1.Top at 500 and triangle1_1.Height at 50, an anchor
                        ' needs a Top under 450. The later neighbour scans do not apply this test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle". For
                            ' triangle12_4 this gives "12_4", so couleur1 becomes "coul12_4d". The
                            ' length of 12 only means "the rest of the string" for these names.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test below reads couleur right after this call, so the call is
                            ' relied on to turn the key in couleur1 into a colour code for that
                            ' side of the anchor.
                            couleur_triangle()
                            ' Both offsets must lie within plus or minus 10 of the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 200, Top 100 and the
                            ' piece dropped at Left 236, Top 95 give 236-230=6 and 95-100=-5, so
                            ' the piece snaps to Left 230, Top 100.
                            If triangle18_1.Top - ctrl.Top <= 10 And triangle18_1.Top - ctrl.Top >= -10 And triangle18_1.Left - (ctrl.Left + 30) <= 10 And triangle18_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Each side test accepts its own code or 4: here 2 or 4, with 3 or
                                ' 4 for g sides and 1 or 4 for h sides. Code 4 therefore passes on
                                ' every side.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the key in chiffre, and its result
                                    ' is read from chiffred. It is copied into chiffre2d at once,
                                    ' because later chiffrage calls in this handler reuse the same
                                    ' result fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece takes the anchor's exact coordinates plus the
                                    ' 30-pixel step. The neighbour and overlap scans below compare
                                    ' with "=", not a tolerance, so they depend on these exact
                                    ' values.
                                    triangle18_1.Top = ctrl.Top
                                    triangle18_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so scans like this one
                                    ' see it as a possible anchor or neighbour from now on.
                                    triangle18_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A close anchor with the wrong colour refuses the drop
                                    ' outright. The piece goes back to the twin's position,
                                    ' Enabled is left as it is, and none of the later branches are
                                    ' tried.
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If


                Next ctrl
            Next b
        Next a
        ' This runs only after a left-anchor snap. It looks for a placed piece exactly 30 pixels
        ' further right, which is 60 pixels right of the anchor, and reads that neighbour's g
        ' side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the piece snapped at Left 230, Top 100, a match
                                ' needs a disabled even-suffixed control at exactly Left 260, Top
                                ' 100.
                                If triangle18_1.Left + 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A right neighbour with the wrong colour undoes the whole
                                        ' placement. Enabled is set back because the snap above
                                        ' disabled the piece, and the handler exits before any
                                        ' form or counter change.
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        triangle18_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl2
                Next d
            Next c
        End If
        ' This checks for a placed piece exactly 53 pixels lower at the same Left and reads that
        ' neighbour's h side. A match fills the third row of the form.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the piece at Left 230, Top 100, the neighbour
                                ' below must sit at Left 230, Top 153 exactly.
                                If triangle18_1.Top + 53 = ctrl3.Top And triangle18_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        triangle18_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl3
                Next g
            Next f
        End If
        ' The overlap scan covers the odd suffixes 1, 3 and 5, which the anchor and neighbour
        ' scans never look at. It refuses the drop if a placed odd-suffixed piece already sits at
        ' exactly the same coordinates.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name check is needed because triangle18_1 itself has an odd
                            ' suffix and was just disabled by the snap. Without it, the piece
                            ' would match its own position and every snapped drop would be
                            ' refused.
                            If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                ' Enabled is set twice here with the same value; the piece is
                                ' re-enabled and returned to the twin's position.
                                triangle18_1.Enabled = True
                                triangle18_1.Top = triangle18_2.Top
                                triangle18_1.Left = triangle18_2.Left
                                triangle18_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next ctrl4
            Next i
        Next h
        ' The form opens only after every refusal check above has passed, so a refused drop never
        ' shows one. Row 1 always pairs the anchor's d value with this piece's g value.
        If trg1 = 1 Then
            couche = New calculseul
            couche.Show()
            ' operation picks the layout: 1 shows "+" with a fixed order, 2 and 4 put the larger
            ' value first, and 3 shows "x" with a random order. Any other value leaves the operand
            ' and sign fields as the form created them.
            If operation = 1 Then
                couche.chiffre1.Text = chiffre2d
                couche.chiffre2.Text = chiffre1g
                couche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the shown difference from going below zero.
                ' For example, chiffre2d 2 against chiffre1g 3 shows "3 - 2".
                If chiffre2d > chiffre1g Then
                    couche.chiffre1.Text = chiffre2d
                    couche.chiffre2.Text = chiffre1g
                Else
                    couche.chiffre1.Text = chiffre1g
                    couche.chiffre2.Text = chiffre2d
                End If
                couche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2, and each order of the two factors
                ' is equally likely.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    couche.chiffre1.Text = chiffre2d
                    couche.chiffre2.Text = chiffre1g
                Else
                    couche.chiffre1.Text = chiffre1g
                    couche.chiffre2.Text = chiffre2d
                End If
                couche.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    couche.chiffre1.Text = chiffre2d
                    couche.chiffre2.Text = chiffre1g
                Else
                    couche.chiffre1.Text = chiffre1g
                    couche.chiffre2.Text = chiffre2d
                End If
                ' Division uses the same larger-first rule as subtraction, with ":" as the sign.
                couche.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g value, chiffre3g, with this piece's d value, 9,
            ' using the same four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    couche.chiffre3.Text = chiffre3g
                    couche.chiffre4.Text = chiffre1d
                    couche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        couche.chiffre3.Text = chiffre3g
                        couche.chiffre4.Text = chiffre1d
                    Else
                        couche.chiffre3.Text = chiffre1d
                        couche.chiffre4.Text = chiffre3g
                    End If
                    couche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        couche.chiffre3.Text = chiffre3g
                        couche.chiffre4.Text = chiffre1d
                    Else
                        couche.chiffre3.Text = chiffre1d
                        couche.chiffre4.Text = chiffre3g
                    End If
                    couche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        couche.chiffre3.Text = chiffre3g
                        couche.chiffre4.Text = chiffre1d
                    Else
                        couche.chiffre3.Text = chiffre1d
                        couche.chiffre4.Text = chiffre3g
                    End If
                    couche.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h value, chiffre4h, with this piece's b value, 9.
            If trh1 = 1 Then
                If operation = 1 Then
                    couche.chiffre5.Text = chiffre4h
                    couche.chiffre6.Text = chiffre1b
                    couche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        couche.chiffre5.Text = chiffre4h
                        couche.chiffre6.Text = chiffre1b
                    Else
                        couche.chiffre5.Text = chiffre1b
                        couche.chiffre6.Text = chiffre4h
                    End If
                    couche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        couche.chiffre5.Text = chiffre4h
                        couche.chiffre6.Text = chiffre1b
                    Else
                        couche.chiffre5.Text = chiffre1b
                        couche.chiffre6.Text = chiffre4h
                    End If
                    couche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        couche.chiffre5.Text = chiffre4h
                        couche.chiffre6.Text = chiffre1b
                    Else
                        couche.chiffre5.Text = chiffre1b
                        couche.chiffre6.Text = chiffre4h
                    End If
                    couche.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its operands and result, and its result field
            ' is disabled so it cannot be filled in.
            If trd1 = 0 Then
                couche.chiffre3.Text = "/"
                couche.chiffre4.Text = "/"
                couche.resultat2.Text = "/"
                couche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                couche.chiffre5.Text = "/"
                couche.chiffre6.Text = "/"
                couche.resultat3.Text = "/"
                couche.resultat3.Enabled = False
            End If
            ' With neither a side neighbour nor a lower neighbour, only row 1 is left, so the
            ' total field is shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                couche.total.Text = "/"
                couche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Rows 2 and 3 get their labels only when they were filled.
            If chiffremultiple = 1 Then
                couche.m1.Text = nombrechiffre & " x"
                couche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    couche.m3.Text = nombrechiffre & " x"
                    couche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    couche.m5.Text = nombrechiffre & " x"
                    couche.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second branch runs only when no anchor was found on the left. It looks for an
        ' even-suffixed placed piece 30 pixels to the right and reads that anchor's g side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 gives a target of Left
                                ' 170. A drop at Left 165, Top 108 gives offsets of -5 and 8, so
                                ' the piece snaps to Left 170, Top 100.
                                If triangle18_1.Top - ctrl.Top <= 10 And triangle18_1.Top - ctrl.Top >= -10 And triangle18_1.Left - (ctrl.Left - 30) <= 10 And triangle18_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_1.Top = ctrl.Top
                                        triangle18_1.Left = ctrl.Left - 30
                                        triangle18_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, and nothing in this
                                        ' method reads it.
                                        gauche = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next ctrl
                Next b
            Next a
            ' Pieces to the left are read on their d side and pieces to the right on their g side.
            ' Here the left neighbour must sit exactly at Left minus 30, which is 60 pixels left
            ' of the anchor.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_1.Left - 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first branch, a refusal after the snap
                                            ' restores Enabled and the twin's position and ends
                                            ' the handler.
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The check below is the same as in the first branch: exactly 53 pixels lower, h side,
            ' and a result kept in chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle18_1.Top + 53 = ctrl3.Top And triangle18_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' This is the same odd-suffix overlap refusal as above. It runs after this branch's
            ' neighbour scans and before its form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                    triangle18_1.Enabled = True
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    triangle18_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h
            ' Row 1 pairs the right-hand anchor's g value with this piece's d value. Row 2 pairs
            ' the left neighbour's d value with this piece's g value.
            If trg2 = 1 Then
                couche2 = New calculseul
                couche2.Show()
                If operation = 1 Then
                    couche2.chiffre1.Text = chiffre2g
                    couche2.chiffre2.Text = chiffre1d
                    couche2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g 12 against chiffre1d 9 shows "12 - 9"; swap the two
                    ' values and the order still puts 12 first.
                    If chiffre2g > chiffre1d Then
                        couche2.chiffre1.Text = chiffre2g
                        couche2.chiffre2.Text = chiffre1d
                    Else
                        couche2.chiffre1.Text = chiffre1d
                        couche2.chiffre2.Text = chiffre2g
                    End If
                    couche2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        couche2.chiffre1.Text = chiffre2g
                        couche2.chiffre2.Text = chiffre1d
                    Else
                        couche2.chiffre1.Text = chiffre1d
                        couche2.chiffre2.Text = chiffre2g
                    End If
                    couche2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        couche2.chiffre1.Text = chiffre2g
                        couche2.chiffre2.Text = chiffre1d
                    Else
                        couche2.chiffre1.Text = chiffre1d
                        couche2.chiffre2.Text = chiffre2g
                    End If
                    couche2.signe1.Text = ":"
                End If
                ' Row 2 of this branch uses chiffre3d, which the left-neighbour scan just filled.
                If trd2 = 1 Then
                    If operation = 1 Then
                        couche2.chiffre3.Text = chiffre3d
                        couche2.chiffre4.Text = chiffre1g
                        couche2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            couche2.chiffre3.Text = chiffre3d
                            couche2.chiffre4.Text = chiffre1g
                        Else
                            couche2.chiffre3.Text = chiffre1g
                            couche2.chiffre4.Text = chiffre3d
                        End If
                        couche2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            couche2.chiffre3.Text = chiffre3d
                            couche2.chiffre4.Text = chiffre1g
                        Else
                            couche2.chiffre3.Text = chiffre1g
                            couche2.chiffre4.Text = chiffre3d
                        End If
                        couche2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            couche2.chiffre3.Text = chiffre3d
                            couche2.chiffre4.Text = chiffre1g
                        Else
                            couche2.chiffre3.Text = chiffre1g
                            couche2.chiffre4.Text = chiffre3d
                        End If
                        couche2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built as in the first branch, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        couche2.chiffre5.Text = chiffre4h
                        couche2.chiffre6.Text = chiffre1b
                        couche2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            couche2.chiffre5.Text = chiffre4h
                            couche2.chiffre6.Text = chiffre1b
                        Else
                            couche2.chiffre5.Text = chiffre1b
                            couche2.chiffre6.Text = chiffre4h
                        End If
                        couche2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            couche2.chiffre5.Text = chiffre4h
                            couche2.chiffre6.Text = chiffre1b
                        Else
                            couche2.chiffre5.Text = chiffre1b
                            couche2.chiffre6.Text = chiffre4h
                        End If
                        couche2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            couche2.chiffre5.Text = chiffre4h
                            couche2.chiffre6.Text = chiffre1b
                        Else
                            couche2.chiffre5.Text = chiffre1b
                            couche2.chiffre6.Text = chiffre4h
                        End If
                        couche2.signe3.Text = ":"
                    End If
                End If
                ' The placeholder and disabling rules match the first branch but are keyed on trd2
                ' and trh2.
                If trd2 = 0 Then
                    couche2.chiffre3.Text = "/"
                    couche2.chiffre4.Text = "/"
                    couche2.resultat2.Text = "/"
                    couche2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    couche2.chiffre5.Text = "/"
                    couche2.chiffre6.Text = "/"
                    couche2.resultat3.Text = "/"
                    couche2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    couche2.total.Text = "/"
                    couche2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule, keyed on this branch's flags.
                If chiffremultiple = 1 Then
                    couche2.m1.Text = nombrechiffre & " x"
                    couche2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        couche2.m3.Text = nombrechiffre & " x"
                        couche2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        couche2.m5.Text = nombrechiffre & " x"
                        couche2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third branch runs only when neither side anchor matched. It looks for a placed piece
        ' about 53 pixels below and reads that anchor's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the piece with the spot one step above the
                                ' anchor. Example: an anchor at Top 300, Left 120 and a drop at
                                ' Top 250, Left 125 give 250-300+53=3 and 5, so the piece snaps to
                                ' Top 247, Left 120.
                                If triangle18_1.Top - ctrl.Top + 53 <= 10 And triangle18_1.Top - ctrl.Top + 53 >= -10 And triangle18_1.Left - ctrl.Left <= 10 And triangle18_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece sits exactly 53 pixels above the anchor, which
                                        ' is the same vertical step the neighbour-below scans test
                                        ' for.
                                        triangle18_1.Top = ctrl.Top - 53
                                        triangle18_1.Left = ctrl.Left
                                        triangle18_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                Next b
            Next a
            ' With the piece now placed above the anchor, side neighbours are checked exactly 30
            ' pixels to each side: the left one on its d side here, the right one on its g side
            ' next.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_1.Left - 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next d
                Next c
            End If
            ' The right-neighbour scan sets the same trd3 flag as the left-neighbour scan.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_1.Left + 30 = ctrl3.Left And triangle18_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If
            ' This is the same overlap refusal, run before this branch's form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                    triangle18_1.Enabled = True
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    triangle18_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h
            ' Row 1 pairs the anchor's h value, chiffre2h, with this piece's b value, 9, using the
            ' same four operation layouts as the other branches.
            If trg3 = 1 Then
                couche3 = New calculseul
                couche3.Show()
                If operation = 1 Then
                    couche3.chiffre1.Text = chiffre2h
                    couche3.chiffre2.Text = chiffre1b
                    couche3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        couche3.chiffre1.Text = chiffre2h
                        couche3.chiffre2.Text = chiffre1b
                    Else
                        couche3.chiffre1.Text = chiffre1b
                        couche3.chiffre2.Text = chiffre2h
                    End If
                    couche3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        couche3.chiffre1.Text = chiffre2h
                        couche3.chiffre2.Text = chiffre1b
                    Else
                        couche3.chiffre1.Text = chiffre1b
                        couche3.chiffre2.Text = chiffre2h
                    End If
                    couche3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        couche3.chiffre1.Text = chiffre2h
                        couche3.chiffre2.Text = chiffre1b
                    Else
                        couche3.chiffre1.Text = chiffre1b
                        couche3.chiffre2.Text = chiffre2h
                    End If
                    couche3.signe1.Text = ":"
                End If
                ' Row 2 takes chiffre3d with this piece's g value, 3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        couche3.chiffre3.Text = chiffre3d
                        couche3.chiffre4.Text = chiffre1g
                        couche3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            couche3.chiffre3.Text = chiffre3d
                            couche3.chiffre4.Text = chiffre1g
                        Else
                            couche3.chiffre3.Text = chiffre1g
                            couche3.chiffre4.Text = chiffre3d
                        End If
                        couche3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            couche3.chiffre3.Text = chiffre3d
                            couche3.chiffre4.Text = chiffre1g
                        Else
                            couche3.chiffre3.Text = chiffre1g
                            couche3.chiffre4.Text = chiffre3d
                        End If
                        couche3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            couche3.chiffre3.Text = chiffre3d
                            couche3.chiffre4.Text = chiffre1g
                        Else
                            couche3.chiffre3.Text = chiffre1g
                            couche3.chiffre4.Text = chiffre3d
                        End If
                        couche3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        couche3.chiffre5.Text = chiffre4h
                        couche3.chiffre6.Text = chiffre1b
                        couche3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            couche3.chiffre5.Text = chiffre4h
                            couche3.chiffre6.Text = chiffre1b
                        Else
                            couche3.chiffre5.Text = chiffre1b
                            couche3.chiffre6.Text = chiffre4h
                        End If
                        couche3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            couche3.chiffre5.Text = chiffre4h
                            couche3.chiffre6.Text = chiffre1b
                        Else
                            couche3.chiffre5.Text = chiffre1b
                            couche3.chiffre6.Text = chiffre4h
                        End If
                        couche3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            couche3.chiffre5.Text = chiffre4h
                            couche3.chiffre6.Text = chiffre1b
                        Else
                            couche3.chiffre5.Text = chiffre1b
                            couche3.chiffre6.Text = chiffre4h
                        End If
                        couche3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get "/" and disabled result fields, as in the other
                ' branches.
                If trd3 = 0 Then
                    couche3.chiffre3.Text = "/"
                    couche3.chiffre4.Text = "/"
                    couche3.resultat2.Text = "/"
                    couche3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    couche3.chiffre5.Text = "/"
                    couche3.chiffre6.Text = "/"
                    couche3.resultat3.Text = "/"
                    couche3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    couche3.total.Text = "/"
                    couche3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    couche3.m1.Text = nombrechiffre & " x"
                    couche3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        couche3.m3.Text = nombrechiffre & " x"
                        couche3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        couche3.m5.Text = nombrechiffre & " x"
                        couche3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Only a completed placement counts. compteurtriangle goes up by one, and the count is
        ' written into compteur's Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
        ' With no anchor within reach, or with only anchors resting on the base, the drop is
        ' undone by moving the piece back to its twin's position. Refusals elsewhere have already
        ' exited before this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_1.Top = triangle18_2.Top
            triangle18_1.Left = triangle18_2.Left

        End If

    End Sub

End Class
