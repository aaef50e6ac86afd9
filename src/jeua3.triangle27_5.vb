' Handles a mouse release on the triangle27_5 control in Panel1. A right release swaps it for
' triangle27_6. A left release tries to snap it against a disabled triangle in three ordered
' attempts: to its right, then to its left, then above it. Each later attempt runs only when the
' earlier ones set no trg flag. Anchors and neighbours are found by rebuilding names of the form
' triangle{n}_{k} and scanning Panel1.Controls, and their values come from couleur_triangle and
' chiffrage through the shared fields couleur1/couleur and chiffre/chiffred/chiffreg/chiffreh. A
' rejected couleur or an exact overlap sends the triangle back to triangle27_2's position and ends
' the handler. Otherwise a new calculseul form is filled with one row per matched edge, and
' compteurtriangle goes up.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Everything after the right-button branch runs for every other button, not just button 1. The
    ''' flags trg, trd and trh and the chiffre fields it writes are class-level, so their values
    ''' stay after the handler returns. They can be read until the next release resets them.
    ''' </summary>
    Private Sub triangle27_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_5.MouseUpEvent
        ' Button 2 is the right button. It swaps triangle27_5 for triangle27_6. The handler leaves
        ' here, so the placement checks below do not run for triangle27_5.
        If e.button = 2 Then
            triangle27_5.Visible = False
            triangle27_6.Visible = True
            triangle27_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Releases with any other button except 2 leave it
        ' unchanged but still run the placement code below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release. trg1, trg2 and trg3 record which anchor
        ' attempt snapped the triangle, and they gate the later attempts and the final counter.
        ' trd and trh record whether a side neighbour and a lower neighbour matched, and they
        ' decide which calculseul rows are filled or blanked with "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'triangle gauche de droite Total
        chiffre1g = 4
        ' These are triangle27_5's own operands. chiffre1g is paired with the value read from a
        ' neighbour on its left, chiffre1d with the value from a neighbour on its right, and
        ' chiffre1b with the value from the triangle it sits on or above. Each pair becomes one
        ' row of the calculseul form.
        chiffre1d = 7
        chiffre1b = 5
        ' Only suffixes 2, 4 and 6 are scanned. triangle27_5 has an odd suffix, so it can never
        ' act as its own anchor. For each of the 183 built names, the inner loop walks the whole
        ' of Panel1.Controls to find the control with that name. The loops keep going after a
        ' match, so a later matching anchor overwrites the snap and chiffre2d from an earlier one.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A triangle only counts as an anchor when it is disabled, which is how
                        ' this handler marks a placed triangle, and its Top lies above socle1.Top
                        ' minus one triangle height. For example, with socle1.Top at 500 and
                        ' triangle1_1.Height at 50, only anchors with Top below 450 qualify. The
                        ' neighbour scans further down do not apply this limit.
                        If ctrl.Enabled = False _
                        And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle". So
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d".
                            ' couleur is read right after couleur_triangle is called, so this call
                            ' must come before every couleur test. Here it runs for every
                            ' qualifying anchor, whether or not the triangle is near it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop point must be within 10 px, on both axes, of the spot 30 px
                            ' right of the anchor at the same Top. For an anchor at Left 200 and
                            ' Top 100, the target is 230,100. A drop at 238,93 gives differences
                            ' of 8 and -7 and snaps. A drop at Left 242 gives 12 and does not
                            ' snap.
                            If triangle27_5.Top - ctrl.Top <= 10 _
                            And triangle27_5.Top - ctrl.Top >= -10 _
                            And triangle27_5.Left - (ctrl.Left + 30) <= 10 _
                            And triangle27_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's "d" value is accepted when couleur is 3 or 4. In
                                ' the rejection branch the triangle is moved home without touching
                                ' Enabled, because nothing has disabled it yet in this attempt.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates. The neighbour scans below,
                                    ' and the overlap scan, compare positions with strict
                                    ' equality, so they only match correctly because of this exact
                                    ' snap. Disabling the triangle marks it as placed in the same
                                    ' way as the anchors it is checked against.
                                    triangle27_5.Top = ctrl.Top
                                    triangle27_5.Left = ctrl.Left + 30
                                    triangle27_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle27_2's current Top and Left serve as the return
                                    ' position in every rejection branch. Exit Sub here skips the
                                    ' overlap check, the calculseul form and the counter.
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This runs only after an anchor snap in the first attempt. It looks for a disabled
        ' even-suffix triangle exactly 30 px to the right at the same Top, and reads its "g"
        ' value. With triangle27_5 snapped at 230,100, only a triangle at 260,100 matches.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle27_5.Left + 30 = ctrl2.Left _
                                And triangle27_5.Top = ctrl2.Top Then
                                    ' The "g" side is accepted when couleur is 1 or 4. A rejection
                                    ' re-enables triangle27_5 because the anchor snap had disabled
                                    ' it. trg1 stays 1 but is never acted on, since the handler
                                    ' exits here.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the lower neighbour: a disabled even-suffix triangle 53 px lower at the same
        ' Left, whose "h" value is read into chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Equality is exact. With triangle27_5 at Top 100 and Left 230,
                                ' only a triangle at Top 153 and Left 230 matches.
                                If triangle27_5.Top + 53 = ctrl3.Top And triangle27_5.Left = ctrl3.Left Then
                                    ' The "h" side is accepted when couleur is 2 or 4. A mismatch
                                    ' undoes the placement, including re-enabling the triangle,
                                    ' even though the anchor and any right neighbour had already
                                    ' passed.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        triangle27_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'triangle haut retour stop
        For h = 1 To 61 Step 1
            ' This scans the odd suffixes 1, 3 and 5, so triangle27_5 itself appears among them.
            ' The name test keeps it from matching its own position once it has been disabled. The
            ' scan runs even when trg1 is 0, so a drop that lands exactly on a disabled odd-suffix
            ' triangle is sent home before the left and above attempts are tried.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                triangle27_5.Enabled = True
                                triangle27_5.Top = triangle27_2.Top
                                triangle27_5.Left = triangle27_2.Left
                                triangle27_5.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown on each successful release of this attempt.
        ' It is shown before its fields are filled, and it is not kept in any field, so earlier
        ' forms stay open independently.
        If trg1 = 1 Then
            Dim calculseu1 As New calculseul
            calculseu1.Show()
            ' operation selects the operator: 1 for "+", 2 for "-", 3 for "x" and 4 for ":". With
            ' any other value, the operand and sign fields of the matched rows are left unset. Row
            ' one pairs the anchor's value chiffre2d with chiffre1g.
            If operation = 1 Then
                calculseu1.chiffre1.Text = chiffre2d
                calculseu1.chiffre2.Text = chiffre1g
                calculseu1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger operand goes first so the result cannot be negative.
                ' With chiffre2d at 9 and chiffre1g at 4, the row reads 9 - 4. When the two are
                ' equal, the Else branch runs and the order makes no difference.
                If chiffre2d > chiffre1g Then
                    calculseu1.chiffre1.Text = chiffre2d
                    calculseu1.chiffre2.Text = chiffre1g
                Else
                    calculseu1.chiffre1.Text = chiffre1g
                    calculseu1.chiffre2.Text = chiffre2d
                End If
                calculseu1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize() ' Initialise le générateur de nombres aléatoires.
                ' Rnd returns a value from 0 up to but not including 1, so the expression floors
                ' to 1 or 2. A draw of 0.7 gives Int(2.4) = 2, so chiffre1g is shown first. The
                ' random order applies only to multiplication, where order does not change the
                ' product.
                mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                If mul = 1 Then
                    calculseu1.chiffre1.Text = chiffre2d
                    calculseu1.chiffre2.Text = chiffre1g
                Else
                    calculseu1.chiffre1.Text = chiffre1g
                    calculseu1.chiffre2.Text = chiffre2d
                End If
                calculseu1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first. For 4 and 12, the row reads 12 : 4.
                If chiffre2d > chiffre1g Then
                    calculseu1.chiffre1.Text = chiffre2d
                    calculseu1.chiffre2.Text = chiffre1g
                Else
                    calculseu1.chiffre1.Text = chiffre1g
                    calculseu1.chiffre2.Text = chiffre2d
                End If
                calculseu1.signe1.Text = ":"
            End If

            ' Row two is filled only when a right neighbour matched. It pairs that neighbour's
            ' chiffre3g with chiffre1d, using the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseu1.chiffre3.Text = chiffre3g
                    calculseu1.chiffre4.Text = chiffre1d
                    calculseu1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseu1.chiffre3.Text = chiffre3g
                        calculseu1.chiffre4.Text = chiffre1d
                    Else
                        calculseu1.chiffre3.Text = chiffre1d
                        calculseu1.chiffre4.Text = chiffre3g
                    End If
                    calculseu1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' Initialise le générateur de nombres aléatoires.
                    mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                    If mul = 1 Then
                        calculseu1.chiffre3.Text = chiffre3g
                        calculseu1.chiffre4.Text = chiffre1d
                    Else
                        calculseu1.chiffre3.Text = chiffre1d
                        calculseu1.chiffre4.Text = chiffre3g
                    End If
                    calculseu1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseu1.chiffre3.Text = chiffre3g
                        calculseu1.chiffre4.Text = chiffre1d
                    Else
                        calculseu1.chiffre3.Text = chiffre1d
                        calculseu1.chiffre4.Text = chiffre3g
                    End If
                    calculseu1.signe2.Text = ":"
                End If
            End If

            ' Row three is filled only when a lower neighbour matched. It pairs chiffre4h with
            ' chiffre1b, again larger first for "-" and ":" and in random order for "x".
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseu1.chiffre5.Text = chiffre4h
                    calculseu1.chiffre6.Text = chiffre1b
                    calculseu1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseu1.chiffre5.Text = chiffre4h
                        calculseu1.chiffre6.Text = chiffre1b
                    Else
                        calculseu1.chiffre5.Text = chiffre1b
                        calculseu1.chiffre6.Text = chiffre4h
                    End If
                    calculseu1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' Initialise le générateur de nombres aléatoires.
                    mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                    If mul = 1 Then
                        calculseu1.chiffre5.Text = chiffre4h
                        calculseu1.chiffre6.Text = chiffre1b
                    Else
                        calculseu1.chiffre5.Text = chiffre1b
                        calculseu1.chiffre6.Text = chiffre4h
                    End If
                    calculseu1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseu1.chiffre5.Text = chiffre4h
                        calculseu1.chiffre6.Text = chiffre1b
                    Else
                        calculseu1.chiffre5.Text = chiffre1b
                        calculseu1.chiffre6.Text = chiffre4h
                    End If
                    calculseu1.signe3.Text = ":"
                End If
            End If
            ' Rows without a matched neighbour are shown as "/", and their result box is disabled
            ' so nothing can be typed into it.
            If trd1 = 0 Then
                calculseu1.chiffre3.Text = "/"
                calculseu1.chiffre4.Text = "/"
                calculseu1.resultat2.Text = "/"
                calculseu1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseu1.chiffre5.Text = "/"
                calculseu1.chiffre6.Text = "/"
                calculseu1.resultat3.Text = "/"
                calculseu1.resultat3.Enabled = False
            End If
            ' total is blanked only when both extra rows are missing. With one extra row, total
            ' stays enabled alongside the two filled rows.
            If trd1 = 0 And trh1 = 0 Then
                calculseu1.total.Text = "/"
                calculseu1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every operand label of a filled row gets nombrechiffre
            ' followed by " x". The m1 and m2 labels of row one are always set, and the others
            ' only for rows whose flag is 1.
            If chiffremultiple = 1 Then
                calculseu1.m1.Text = nombrechiffre & " x"
                calculseu1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseu1.m3.Text = nombrechiffre & " x"
                    calculseu1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseu1.m5.Text = nombrechiffre & " x"
                    calculseu1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'triangle gauche de droite Total
        If trg1 = 0 Then
            ' The left attempt runs only when the right attempt anchored nothing. It mirrors that
            ' attempt: triangle27_5 is placed 30 px to the left of an anchor, and the anchor's "g"
            ' value is read with couleur 1 or 4 accepted.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False _
                            And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 px left of the anchor. For an anchor at Left
                                ' 200 and Top 100, the target is 170,100. A drop at 164,105 gives
                                ' differences of -6 and 5 and snaps to 170,100.
                                If triangle27_5.Top - ctrl.Top <= 10 _
                                And triangle27_5.Top - ctrl.Top >= -10 _
                                And triangle27_5.Left - (ctrl.Left - 30) <= 10 _
                                And triangle27_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle27_5.Top = ctrl.Top
                                        triangle27_5.Left = ctrl.Left - 30
                                        triangle27_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left snap, the side neighbour sits exactly 30 px further left. Its "d" value
            ' is read into chiffre3d, with couleur 3 or 4 accepted, and any mismatch undoes the
            ' placement.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_5.Left - 30 = ctrl2.Left _
                                    And triangle27_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour test is the same as in the right attempt but sets trh2. It also
            ' writes the shared chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle27_5.Top + 53 = ctrl3.Top And triangle27_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle haut retour stop
            For h = 1 To 61 Step 1
                ' The overlap scan is repeated because a successful left snap has moved the
                ' triangle since the previous scan. If nothing snapped, the position is unchanged
                ' and the scan gives the same answer as before.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                    triangle27_5.Enabled = True
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    triangle27_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled the same way as in the right attempt, with the sides swapped. Row
            ' one pairs the anchor's chiffre2g with chiffre1d, row two pairs the left neighbour's
            ' chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculseu2 As New calculseul
                calculseu2.Show()
                If operation = 1 Then
                    calculseu2.chiffre1.Text = chiffre2g
                    calculseu2.chiffre2.Text = chiffre1d
                    calculseu2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger operand goes first for "-" and ":". With chiffre2g at 3 and
                    ' chiffre1d at 7, the row reads 7 - 3.
                    If chiffre2g > chiffre1d Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If
                    calculseu2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' Initialise le générateur de nombres aléatoires.
                    mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                    If mul = 1 Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If
                    calculseu2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseu2.chiffre1.Text = chiffre2g
                        calculseu2.chiffre2.Text = chiffre1d
                    Else
                        calculseu2.chiffre1.Text = chiffre1d
                        calculseu2.chiffre2.Text = chiffre2g
                    End If
                    calculseu2.signe1.Text = ":"
                End If

                ' Row two is filled only when a left neighbour matched in this attempt.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseu2.chiffre3.Text = chiffre3d
                        calculseu2.chiffre4.Text = chiffre1g
                        calculseu2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g
                        Else
                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d
                        End If
                        calculseu2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' Initialise le générateur de nombres aléatoires.
                        mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                        If mul = 1 Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g
                        Else
                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d
                        End If
                        calculseu2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseu2.chiffre3.Text = chiffre3d
                            calculseu2.chiffre4.Text = chiffre1g
                        Else
                            calculseu2.chiffre3.Text = chiffre1g
                            calculseu2.chiffre4.Text = chiffre3d
                        End If
                        calculseu2.signe2.Text = ":"
                    End If
                End If

                ' Row three is filled only when the lower neighbour matched in this attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseu2.chiffre5.Text = chiffre4h
                        calculseu2.chiffre6.Text = chiffre1b
                        calculseu2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseu2.chiffre5.Text = chiffre4h
                            calculseu2.chiffre6.Text = chiffre1b
                        Else
                            calculseu2.chiffre5.Text = chiffre1b
                            calculseu2.chiffre6.Text = chiffre4h
                        End If
                        calculseu2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' Initialise le générateur de nombres aléatoires.
                        mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                        If mul = 1 Then
                            calculseu2.chiffre5.Text = chiffre4h
                            calculseu2.chiffre6.Text = chiffre1b
                        Else
                            calculseu2.chiffre5.Text = chiffre1b
                            calculseu2.chiffre6.Text = chiffre4h
                        End If
                        calculseu2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseu2.chiffre5.Text = chiffre4h
                            calculseu2.chiffre6.Text = chiffre1b
                        Else
                            calculseu2.chiffre5.Text = chiffre1b
                            calculseu2.chiffre6.Text = chiffre4h
                        End If
                        calculseu2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and their results disabled, as in the right attempt.
                ' total is disabled only when both trd2 and trh2 are 0.
                If trd2 = 0 Then
                    calculseu2.chiffre3.Text = "/"
                    calculseu2.chiffre4.Text = "/"
                    calculseu2.resultat2.Text = "/"
                    calculseu2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseu2.chiffre5.Text = "/"
                    calculseu2.chiffre6.Text = "/"
                    calculseu2.resultat3.Text = "/"
                    calculseu2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseu2.total.Text = "/"
                    calculseu2.total.Enabled = False
                End If

                ' The nombrechiffre prefix follows the same rule as in the right attempt: always
                ' on row one, and on the other rows only when they were filled.
                If chiffremultiple = 1 Then
                    calculseu2.m1.Text = nombrechiffre & " x"
                    calculseu2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseu2.m3.Text = nombrechiffre & " x"
                        calculseu2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseu2.m5.Text = nombrechiffre & " x"
                        calculseu2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'triangle du bas
        If trg1 = 0 And trg2 = 0 Then
            ' The above attempt runs only when neither side attempt snapped. triangle27_5 is
            ' placed 53 px above an anchor at the same Left, the anchor's "h" value is read, and
            ' couleur 2 or 4 is accepted.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False _
                            And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the distance from the spot 53 px above the
                                ' anchor. For an anchor at Top 300, a drop at Top 255 gives 255 -
                                ' 300 + 53 = 8, within the 10 px window, so the triangle snaps to
                                ' Top 247.
                                If triangle27_5.Top - ctrl.Top + 53 <= 10 _
                                And triangle27_5.Top - ctrl.Top + 53 >= -10 _
                                And triangle27_5.Left - ctrl.Left <= 10 _
                                And triangle27_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle27_5.Top = ctrl.Top - 53
                                        triangle27_5.Left = ctrl.Left
                                        triangle27_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_5.Top = triangle27_2.Top
                                        triangle27_5.Left = triangle27_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After an above snap, a triangle exactly 30 px to the left at the same Top has its
            ' "d" value read into chiffre3d, with couleur 3 or 4 accepted.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle27_5.Left - 30 = ctrl2.Left _
                                    And triangle27_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right side is then checked at exactly 30 px to the right and the same Top.
            ' couleur 1 or 4 is accepted there, and a rejection sends the triangle home and
            ' re-enables it.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle27_5.Left + 30 = ctrl3.Left _
                                    And triangle27_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle27_5.Top = triangle27_2.Top
                                            triangle27_5.Left = triangle27_2.Left
                                            triangle27_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle haut retour stop

            For h = 1 To 61 Step 1
                ' This is the third overlap scan, repeated here because the above snap may have
                ' moved the triangle onto a disabled odd-suffix triangle.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_5.Top = ctrl4.Top And triangle27_5.Left = ctrl4.Left And ctrl4.Name <> "triangle27_5" Then
                                    triangle27_5.Enabled = True
                                    triangle27_5.Top = triangle27_2.Top
                                    triangle27_5.Left = triangle27_2.Left
                                    triangle27_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor's chiffre2h with chiffre1b, and row two pairs chiffre3d
            ' with chiffre1g, under the same operator and ordering rules as the other forms.
            If trg3 = 1 Then
                Dim calculseu3 As New calculseul
                calculseu3.Show()
                If operation = 1 Then
                    calculseu3.chiffre1.Text = chiffre2h
                    calculseu3.chiffre2.Text = chiffre1b
                    calculseu3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseu3.chiffre1.Text = chiffre2h
                        calculseu3.chiffre2.Text = chiffre1b
                    Else
                        calculseu3.chiffre1.Text = chiffre1b
                        calculseu3.chiffre2.Text = chiffre2h
                    End If
                    calculseu3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' Initialise le générateur de nombres aléatoires.
                    mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                    If mul = 1 Then
                        calculseu3.chiffre1.Text = chiffre2h
                        calculseu3.chiffre2.Text = chiffre1b
                    Else
                        calculseu3.chiffre1.Text = chiffre1b
                        calculseu3.chiffre2.Text = chiffre2h
                    End If
                    calculseu3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseu3.chiffre1.Text = chiffre2h
                        calculseu3.chiffre2.Text = chiffre1b
                    Else
                        calculseu3.chiffre1.Text = chiffre1b
                        calculseu3.chiffre2.Text = chiffre2h
                    End If
                    calculseu3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseu3.chiffre3.Text = chiffre3d
                        calculseu3.chiffre4.Text = chiffre1g
                        calculseu3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g
                        Else
                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d
                        End If
                        calculseu3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' Initialise le générateur de nombres aléatoires.
                        mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                        If mul = 1 Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g
                        Else
                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d
                        End If
                        calculseu3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseu3.chiffre3.Text = chiffre3d
                            calculseu3.chiffre4.Text = chiffre1g
                        Else
                            calculseu3.chiffre3.Text = chiffre1g
                            calculseu3.chiffre4.Text = chiffre3d
                        End If
                        calculseu3.signe2.Text = ":"
                    End If
                End If

                ' Row three is filled only when trh3 is 1. The flags are reset at the start of the
                ' handler, so this row depends on trh3 being set during this release.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseu3.chiffre5.Text = chiffre4h
                        calculseu3.chiffre6.Text = chiffre1b
                        calculseu3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseu3.chiffre5.Text = chiffre4h
                            calculseu3.chiffre6.Text = chiffre1b
                        Else
                            calculseu3.chiffre5.Text = chiffre1b
                            calculseu3.chiffre6.Text = chiffre4h
                        End If
                        calculseu3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' Initialise le générateur de nombres aléatoires.
                        mul = Int((2 * Rnd()) + 1) ' Génère une valeur aléatoire comprise entre 1 et 2.
                        If mul = 1 Then
                            calculseu3.chiffre5.Text = chiffre4h
                            calculseu3.chiffre6.Text = chiffre1b
                        Else
                            calculseu3.chiffre5.Text = chiffre1b
                            calculseu3.chiffre6.Text = chiffre4h
                        End If
                        calculseu3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseu3.chiffre5.Text = chiffre4h
                            calculseu3.chiffre6.Text = chiffre1b
                        Else
                            calculseu3.chiffre5.Text = chiffre1b
                            calculseu3.chiffre6.Text = chiffre4h
                        End If
                        calculseu3.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and disabled as in the other forms. total is disabled
                ' only when both trd3 and trh3 are 0.
                If trd3 = 0 Then
                    calculseu3.chiffre3.Text = "/"
                    calculseu3.chiffre4.Text = "/"
                    calculseu3.resultat2.Text = "/"
                    calculseu3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseu3.chiffre5.Text = "/"
                    calculseu3.chiffre6.Text = "/"
                    calculseu3.resultat3.Text = "/"
                    calculseu3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseu3.total.Text = "/"
                    calculseu3.total.Enabled = False
                End If

                ' The nombrechiffre prefix follows the same rule as in the other two forms.
                If chiffremultiple = 1 Then
                    calculseu3.m1.Text = nombrechiffre & " x"
                    calculseu3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseu3.m3.Text = nombrechiffre & " x"
                        calculseu3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseu3.m5.Text = nombrechiffre & " x"
                        calculseu3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter goes up once per successful release, however many neighbours matched. Every
        ' rejection path returns earlier through Exit Sub and so never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt found an anchor, the triangle goes back to triangle27_2's position. Its
        ' Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_5.Top = triangle27_2.Top
            triangle27_5.Left = triangle27_2.Left
        End If
    End Sub
End Class
