' Handles the mouse release of the triangle14_2 puzzle tile on the jeua2 form. It tries to snap
' the tile against a disabled (placed) tile whose touching edge has a compatible colour code, and
' for an accepted snap it opens a calculseul form filled with arithmetic exercises built from the
' edge values that meet. Three placement attempts run in a fixed order: tile to the right of an
' anchor, tile to its left, then tile below it. A later attempt runs only when the earlier ones
' found no anchor, and each attempt checks its other neighbours and rejects an occupied spot
' before any form is shown. The handler works with couleur_triangle and chiffrage only through
' class fields: it writes couleur1 or chiffre before each call and reads couleur, chiffred,
' chiffreg or chiffreb afterwards.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A left-button release runs the whole placement sequence. Every rejection path puts the tile
    ''' back at triangle14_1's position and leaves with Exit Sub, so no calculseul form is opened
    ''' and compteurtriangle is not incremented.
    ''' </summary>
    Private Sub triangle14_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_2.MouseUpEvent
        ' There is one form variable per placement attempt. The attempts exclude each other (trg2
        ' needs trg1 = 0, trg3 needs both to be 0), so at most one calculseul form is created per
        ' release.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' A right-button release hides this tile and shows triangle14_3 in front of it. The
        ' placement checks below do not run on triangle14_2 afterwards.
        If e.button = 2 Then
            triangle14_2.Visible = False
            triangle14_3.Visible = True
            triangle14_3.BringToFront()
            Exit Sub
        End If
        ' Only button value 1 clears _mouseDown. Any value other than 2 still falls through to the
        ' placement checks below, including ones that leave the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are class fields, so they must be cleared on every release. trg1, trg2
        ' and trg3 record which attempt found an anchor. The d and h flags of the same number
        ' record whether that attempt's second and third neighbour matched. A value left over from
        ' an earlier release would wrongly skip attempts or add exercise rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the tile's own edge values for its g, d and h sides. They are the second
        ' operand paired with a neighbour's value in every exercise row, and they are reassigned
        ' here on each release.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 6

        '------------- verif couleur triangle triangle 1g--------------------

        For a = 1 To 61
            ' Only odd suffixes (1, 3, 5) are scanned for anchors, for A from 1 to 61. Each built
            ' name is compared against every control in Panel1, and a name with no matching
            ' control simply finds nothing.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, which matches how this handler
                        ' marks the tile once it snaps. The tile must also be above the line
                        ' socle1.Top minus triangle1_1.Height. For example, with socle1.Top 600
                        ' and a height of 53, the tile's Top must be below 547 for any snap to be
                        ' tried.
                        If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' example, "triangle7_3" gives "7_3" and couleur1 becomes "coul7_3d".
                            ' The length of 12 is longer than any suffix these loops build. The
                            ' colour is looked up before the distance test, so couleur always
                            ' belongs to the control being tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is plus or minus 10 px around the point (ctrl.Left +
                            ' 30, ctrl.Top). Example: an anchor at Left 110, Top 200 and the tile
                            ' at Left 147, Top 195 give 147 - 140 = 7 and 195 - 200 = -5, so the
                            ' tile snaps to Left 140, Top 200. At Left 152 the difference would be
                            ' 12, so there would be no snap against that anchor.
                            If triangle14_2.Top - ctrl.Top <= 10 And triangle14_2.Top - ctrl.Top >= -10 And triangle14_2.Left - (ctrl.Left + 30) <= 10 And triangle14_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must have code 2 or 4. Code 4 is accepted by
                                ' every edge test in this handler, while 1, 2 and 3 each pass only
                                ' one kind of edge.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage leaves its result in chiffred, which the next call
                                    ' will overwrite. It is copied into chiffre2d at once because
                                    ' the first exercise row reads it much later.
                                    chiffre2d = chiffred
                                    triangle14_2.Top = ctrl.Top
                                    triangle14_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. That is the same
                                    ' state the scans look for, so the overlap scans further down
                                    ' must exclude triangle14_2 by name.
                                    triangle14_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' An anchor in range with the wrong colour rejects the drop
                                    ' outright. The scan stops at this first mismatch, even if
                                    ' another anchor in range would have matched.
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '------------- verif couleur triangle triangle 1d--------------------
        If trg1 = 1 Then
            ' The right-hand neighbour must be a placed odd-suffix tile exactly 30 px to the right
            ' at the same Top. Exact equality is enough here because the snap copied the anchor's
            ' coordinates exactly.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left edge, its "g" code, is the one that touches
                                ' this tile's d side. For example, "triangle8_1" gives couleur1
                                ' "coul8_1g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle14_2.Left + 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                    ' Only codes 3 or 4 are accepted on a g edge. The neighbour's
                                    ' number goes into chiffre3g for the second exercise row,
                                    ' paired with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after the snap undoes it. The tile goes back
                                        ' to triangle14_1's position and is re-enabled, so later
                                        ' scans no longer see it as placed.
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        triangle14_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '------------- verif couleur triangle triangle 1b--------------------
        If trg1 = 1 Then
            ' The upper neighbour must sit exactly 53 px higher at the same Left. For example, a
            ' tile at Top 200 looks for a placed tile at Top 147. Its "b" edge must have code 1 or
            ' 4, and its number goes into chiffre4b.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The condition is written as triangle14_2.Top - 53 = ctrl3.Top,
                                ' so only a tile directly above counts. A tile below, at Top + 53,
                                ' is not examined in this attempt.
                                If triangle14_2.Top - 53 = ctrl3.Top And triangle14_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        triangle14_2.Enabled = True
                                        ' A mismatching upper neighbour ends the handler before
                                        ' the form exists, even though the first neighbour may
                                        ' already have matched.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '------------- verif couleur triangle triangle 2g--------------------
        For h = 1 To 61
            ' The overlap scan looks only at even suffixes (2, 4, 6), which the anchor scans never
            ' visit. It runs even when trg1 is 0. A disabled even tile at exactly the same Top and
            ' Left sends the tile back and stops the handler.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle14_2 itself has an even suffix and is disabled after
                            ' snapping, so it would always match its own position. The name test
                            ' is what prevents that self-match.
                            If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And ctrl4.Name <> "triangle14_2" Then
                                triangle14_2.Enabled = True
                                triangle14_2.Top = triangle14_1.Top
                                triangle14_2.Left = triangle14_1.Left
                                triangle14_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '------------- traitement général--------------------
        If trg1 = 1 Then
            ' This point is reached only after an anchor was found and every neighbour and overlap
            ' check passed. A new calculseul form is created and shown for each accepted release,
            ' and its labels are filled after Show.
            calcul1 = New calculseul
            calcul1.Show()

        'total 
            If operation = 1 Then
                ' operation selects the exercise type, with 1 to 4 giving +, -, x and :. Any other
                ' value leaves the first row's operands and sign untouched. For addition the
                ' anchor's value comes first.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. For example, chiffre2d 4 and chiffre1g
                ' 9 give "9" then "4", so the difference shown is not negative. Equal values take
                ' the Else branch, where the order makes no difference.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns values in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. For example, Rnd 0.7 gives 2.4,
                ' then 2, so the tile's value is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. For example, 6 and 9
                ' are shown as 9 : 6.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
     
            'dizaine 
            If trd1 = 1 Then
                ' The second row pairs the right neighbour's g value, chiffre3g, with the tile's d
                ' value, chiffre1d. It uses the same per-operation ordering rules as the first
                ' row.
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            'centaine 
            If trh1 = 1 Then


                ' The third row pairs the upper neighbour's b value, chiffre4b, with the tile's h
                ' value, chiffre1h.
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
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
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If

            End If

            ' A row whose neighbour did not match shows "/" in both operands and in its answer
            ' box, and that box is disabled. Because the flag is 0, this row was not filled above,
            ' so nothing is overwritten.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With one extra row
            ' present it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' With chiffremultiple set to 1, the operand labels get a prefix of nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 gives "3 x". The m3 to m6 labels are
            ' set only for rows that are present, so missing rows keep their form defaults.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '------------- verif couleur triangle triangle 2d--------------------
        If trg1 = 0 Then
            ' The second attempt places the tile to the left of an anchor, aiming at (ctrl.Left -
            ' 30, ctrl.Top). The ±10 px window and the height rule are the same as in the first
            ' attempt. The anchor's g edge is read here instead of its d edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle14_2.Top - ctrl.Top <= 10 And triangle14_2.Top - ctrl.Top >= -10 And triangle14_2.Left - (ctrl.Left - 30) <= 10 And triangle14_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge must have code 3 or 4. Its number goes
                                    ' into chiffre2g, which is paired with the tile's chiffre1d in
                                    ' the first exercise row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_2.Top = ctrl.Top
                                        triangle14_2.Left = ctrl.Left - 30
                                        triangle14_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this attempt. This handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this attempt the side neighbour sits exactly 30 px to the left. Its "d" edge must
            ' have code 2 or 4, and its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_2.Left - 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper-neighbour test is identical to the first attempt's. It also writes
            ' chiffre4b, which is safe because only one attempt fills a form per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle14_2.Top - 53 = ctrl3.Top And triangle14_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap scan is repeated here so that a left-side snap is also checked before
            ' its form is created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And ctrl4.Name <> "triangle14_2" Then
                                    triangle14_2.Enabled = True
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    triangle14_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calcul
            If trg2 = 1 Then
                ' calcul2 pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
                ' with chiffre1h. It uses the same ordering, random swap and "/" rules as calcul1.
                calcul2 = New calculseul
                calcul2.Show()

            ' total    
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in calcul1, subtraction shows the larger number first. For example,
                    ' chiffre2g 3 and chiffre1d 6 give "6 - 3".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' dizaine
                If trd2 = 1 Then
                    ' The second row here uses the left neighbour's d value against the tile's g
                    ' value (chiffre1g, 9).
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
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
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If

                'centaine
                If trh2 = 1 Then
                    ' The third row here is identical to calcul1's, because the upper-neighbour
                    ' test is the same in both attempts.
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' The "/" handling and the disabling of answer boxes follow the same rules as for
                ' calcul1. The total is disabled only when both extra rows are missing.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The multiplier prefixes follow calcul1's rule: m1 and m2 are always set, and the
                ' other pairs only for rows that are present.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

            '------------- verif couleur triangle triangle 3--------------------
            If trg1 = 0 And trg2 = 0 Then
                ' The third attempt runs only when neither side attempt found an anchor. It places
                ' the tile 53 px below the anchor at the same Left. The window test subtracts 53.
                ' For example, an anchor at Top 100 and the tile at Top 158 give 158 - 100 - 53 =
                ' 5, so the tile snaps to Top 153.
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle14_2.Top - ctrl.Top - 53 <= 10 And triangle14_2.Top - ctrl.Top - 53 >= -10 And triangle14_2.Left - ctrl.Left <= 10 And triangle14_2.Left - ctrl.Left >= -10 Then
                                        ' The anchor's "b" edge must have code 1 or 4, and its
                                        ' number goes into chiffre2b, which is paired with
                                        ' chiffre1h. Unlike the later neighbour tests, this one
                                        ' accepts any position within ±10 px before snapping.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            triangle14_2.Top = ctrl.Top + 53
                                            triangle14_2.Left = ctrl.Left
                                            triangle14_2.Enabled = False
                                            trg3 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                If trg3 = 1 Then
                    ' The left neighbour at exactly Left - 30 must show code 2 or 4 on its d edge.
                    ' Its value goes into chiffre3d and sets trd3.
                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle14_2.Left - 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle14_2.Top = triangle14_1.Top
                                                triangle14_2.Left = triangle14_1.Left
                                                triangle14_2.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                If trg3 = 1 Then
                    ' The right neighbour at exactly Left + 30 must show code 3 or 4 on its g
                    ' edge, and its value is stored in chiffre4g. This attempt has no
                    ' upper-neighbour test, because that place is the anchor itself.
                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle14_2.Left + 30 = ctrl3.Left And triangle14_2.Top = ctrl3.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                triangle14_2.Top = triangle14_1.Top
                                                triangle14_2.Left = triangle14_1.Left
                                                triangle14_2.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' This is the same overlap rejection as in the other attempts. It runs before
                ' calcul3 is created, so a spot already taken yields no form and no count.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And ctrl4.Name <> "triangle14_2" Then
                                        triangle14_2.Enabled = True
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        triangle14_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                'calcul
                If trg3 = 1 Then
                    ' calcul3 pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
                    ' chiffre4g with chiffre1d. Its second and third rows therefore come from side
                    ' neighbours rather than from a side and an upper neighbour.
                    calcul3 = New calculseul
                    calcul3.Show()

                    'total 
                    If operation = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                        calcul3.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction again puts the larger number first. For example, chiffre2b 2
                        ' against chiffre1h 6 shows "6 - 2".
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = ":"
                    End If

                    'dizaine
                    If trd3 = 1 Then
                        ' The second row pairs the left neighbour's d value with the tile's g
                        ' value, as in calcul2.
                        If operation = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                            calcul3.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = ":"
                        End If
                    End If

                    'centaine
                    If trh3 = 1 Then
                        ' The third row pairs the right neighbour's g value, chiffre4g, with the
                        ' tile's d value, chiffre1d.
                        If operation = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                            calcul3.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = ":"
                        End If
                    End If

                    ' Missing neighbours are shown with "/" and disabled answer boxes, following
                    ' the same rule as the other two forms.
                    If trd3 = 0 Then
                        calcul3.chiffre3.Text = "/"
                        calcul3.chiffre4.Text = "/"
                        calcul3.resultat2.Text = "/"
                        calcul3.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        calcul3.chiffre5.Text = "/"
                        calcul3.chiffre6.Text = "/"
                        calcul3.resultat3.Text = "/"
                        calcul3.resultat3.Enabled = False
                    End If
                    If trd3 = 0 And trh3 = 0 Then
                        calcul3.total.Text = "/"
                        calcul3.total.Enabled = False
                    End If
                    ' The multiplier prefixes are applied per present row, as for the other forms.
                    If chiffremultiple = 1 Then
                        calcul3.m1.Text = nombrechiffre & " x"
                        calcul3.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calcul3.m3.Text = nombrechiffre & " x"
                            calcul3.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            calcul3.m5.Text = nombrechiffre & " x"
                            calcul3.m6.Text = nombrechiffre & " x"
                        End If

                    End If
                End If
            End If

            '------------- retour au début si pas de couleur correspondante--------
            If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
                ' This runs only when no attempt found an anchor, so the tile was never disabled
                ' during this release. It returns to triangle14_1's position without an early
                ' exit.
                triangle14_2.Top = triangle14_1.Top
                triangle14_2.Left = triangle14_1.Left
            End If

            '-----comptage des triangles 
            If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
                ' This is reached only by an accepted placement, because every rejection exits
                ' earlier. At most one trg flag can be 1, so each accepted release adds exactly 1.
                ' The total is written to the compteur label.
                compteurtriangle = compteurtriangle + 1
                compteur.Text = compteurtriangle
            End If

    End Sub


End Class
