' Handles releasing the triangle piece triangle8_5 on the Panel1 board: a right click swaps it for
' triangle8_6, and a left-button drop tries to dock it against a piece already laid down, meaning
' a disabled control. The first contact is tried in a fixed order: a neighbour about 30 px to the
' left, then 30 px to the right, then 53 px below. That contact decides which other edges are
' checked, each one gated by the couleur value read after couleur_triangle runs. A colour mismatch
' or an overlap sends the piece to triangle8_2's coordinates. A dock opens a calculseul window
' with one row per touching edge and raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' MouseUp handler for triangle8_5. The flags trg1..trh3, the loop counters and the ctrl
    ''' variables are not declared here, so they keep their values between events. Each exit path
    ''' either leaves the piece snapped and disabled, or moves it onto triangle8_2's Top and Left.
    ''' </summary>
    Private Sub triangle8_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_5.MouseUpEvent
        ' retour à la position initiale avec la souris
        If e.button = 2 Then
            triangle8_5.Visible = False
            triangle8_6.Visible = True
            triangle8_6.BringToFront()
            Exit Sub
        End If
        ' Button 1 (left) ends the drag by clearing the shared _mouseDown flag. Any other button
        ' value still runs all the docking logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' mise à 0 des valeurs de trg
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers this piece brings to each pair. chiffre1g is paired with a neighbour's d
        ' value, chiffre1d with a g value, and chiffre1b with an h value.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 1

        ' Builds every name from triangle1_2 to triangle61_6 with an even second part, 183 names
        ' in all. Each name is compared against every control in Panel1, so the cost is 183 times
        ' the panel's control count.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' boucle sur le triangle a droite
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only laid-down (disabled) pieces count as a first contact, and only if
                        ' their Top is above socle1.Top minus one triangle1_1 height. For example,
                        ' with socle1.Top 500 and height 53, only Top < 447 qualifies.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from position 9 drops the 8-letter "triangle" prefix. So
                            ' "triangle12_4" gives "12_4", and the key becomes "coul12_4d".
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur_triangle runs after couleur1 is set, and couleur is tested
                            ' right after. The key must therefore be built before this call.
                            couleur_triangle()
                            ' Snap tolerance of ±10 px around the spot just right of the neighbour
                            ' (its Left + 30, same Top). For example, a neighbour at Left 100, Top
                            ' 200 and the piece at Left 137, Top 205 give offsets 7 and 5, so it
                            ' matches.
                            If triangle8_5.Top - ctrl.Top <= 10 And triangle8_5.Top - ctrl.Top >= -10 And triangle8_5.Left - (ctrl.Left + 30) <= 10 And triangle8_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts this edge. Any other value rejects
                                ' the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    ' chiffre gets the same key before chiffrage runs, and
                                    ' chiffred is read right after it into chiffre2d. That value
                                    ' becomes the first operand paired with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact offset position. The later
                                    ' checks rely on this, because they compare coordinates with
                                    ' strict equality.
                                    triangle8_5.Top = ctrl.Top
                                    triangle8_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as laid down, so it now passes the
                                    ' Enabled = False filter in these same scans.
                                    triangle8_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch moves the piece onto triangle8_2's
                                    ' coordinates and stops. The piece is not disabled on this
                                    ' path, so Enabled is left untouched.
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' boucle a gauche apres trg
        If trg1 = 1 Then
            ' Runs only after a left-neighbour dock. It looks for a laid piece sitting exactly 30
            ' px to the right of the snapped position.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle8_5.Left + 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                    ' The right-hand neighbour's g key must give couleur 1 or 4.
                                    ' Its number goes to chiffre3g and opens the second
                                    ' calculation row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        triangle8_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' boucle en haut après trg
        If trg1 = 1 Then
            ' Third edge check: a laid piece whose Top is exactly 53 px greater than the piece's
            ' (lower on screen), at the same Left, read through its h key.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    ' boucle sur le triangle en haut
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle8_5.Top + 53 = ctrl3.Top And triangle8_5.Left = ctrl3.Left Then
                                    ' Only couleur 2 or 4 passes. chiffre4h becomes the
                                    ' neighbour's value for the third row, paired with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        triangle8_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over odd-numbered names (_1, _3, _5). If a laid piece occupies the very
        ' same Top and Left, the drop is undone. This runs whether or not trg1 was set.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                ' boucle triangle inferieur apres trh
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle8_5 is itself an odd-numbered name and is now disabled at
                            ' its own position, so it has to be excluded or it would always match
                            ' itself.
                            If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                triangle8_5.Enabled = True
                                triangle8_5.Top = triangle8_2.Top
                                triangle8_5.Left = triangle8_2.Left
                                triangle8_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '///////////////////////////variable apres triangle tourne///////////////////////////

        '--------------------------------------------------------------
        'fenetre de calcul des trg en fonction du nombre de chiffres TROIS NOMBRE
        '--------------------------------------------------------------

        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful dock. Its labels
            ' are filled after Show, so they change on a window that is already visible.
            Dim calc As New calculseul

            calc.Show()
            ' The shared operation value selects the sign: 1 for "+", 2 for "-", 3 for "x" and 4
            ' for ":". Any other value leaves the first row and signe1 unset.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the result is never negative.
                ' For example, chiffre2d 3 and chiffre1g 2 give "3 - 2". On equal values chiffre1g
                ' goes first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Int(2 * Rnd() + 1) yields only 1
                ' or 2, and 1 puts the neighbour's number first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division puts the larger number first, the same way as subtraction, so the
                ' dividend is never smaller than the divisor.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            '--------------------------------------------------------------
            'ajout des deuxieme et troisieme nombres à la fenetre calculseul
            '--------------------------------------------------------------

            If trd1 = 1 Then
                ' The second row pairs the right neighbour's chiffre3g with this piece's
                ' chiffre1d, under the same four-way rules as the first row.
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then

                ' The third row pairs the lower neighbour's chiffre4h with chiffre1b. The ordering
                ' rules for "-" and ":" and the random order for "x" match the rows above.
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"
                End If
            End If


            ' With no second contact, row two is filled with "/" and its answer field is disabled,
            ' so only the active rows can be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If

            ' The total field is disabled only when neither extra row is active, that is, when a
            ' single pair was formed.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' si la multiplication a un chiffre
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each active row's multiplier labels get the
                ' nombrechiffre prefix followed by " x". The m1/m2 labels always get it, and m3 to
                ' m6 only for docked edges.
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        '/////////////////////// si trg1=0 on incremente a gauche de 30///////////////////////


        If trg1 = 0 Then
            ' Second attempt, reached only when no left-neighbour dock happened. The piece is now
            ' tested against the spot 30 px left of each laid piece, so the neighbour sits to its
            ' right.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 px tolerance, centred on the neighbour's Left − 30.
                                ' For example, a neighbour at Left 130 and the piece at Left 95
                                ' give 95 − 100 = −5, which is within range.
                                If triangle8_5.Top - ctrl.Top <= 10 And triangle8_5.Top - ctrl.Top >= -10 And triangle8_5.Left - (ctrl.Left - 30) <= 10 And triangle8_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The neighbour's g key must give couleur 1 or 4. Its number
                                    ' is kept in chiffre2g and paired with chiffre1d in the
                                    ' window.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_5.Top = ctrl.Top
                                        triangle8_5.Left = ctrl.Left - 30
                                        triangle8_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, recording that the
                                        ' first contact was with a piece on the right.
                                        gauche = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' boucle a droite apres trg2
            If trg2 = 1 Then
                ' After the right-side dock, a neighbour exactly 30 px to the left is tested
                ' through its d key. A match fills chiffre3d, which is paired with chiffre1g.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_5.Left - 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' boucle en haut après trg2
            If trg2 = 1 Then
                ' The lower-edge check, identical to the one after trg1. It uses Top + 53 and the
                ' h key, and shares chiffre4h with that path.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        ' boucle sur le triangle en haut
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle8_5.Top + 53 = ctrl3.Top And triangle8_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' boucle triangle inferieur apres trh2
            For h = 1 To 61 Step 1
                ' The overlap guard is repeated for this path. It also runs when trg2 stayed 0, in
                ' which case the piece is still enabled and unmoved.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ' boucle triangle inferieur 
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                    triangle8_5.Enabled = True
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    triangle8_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window is filled as in the first path, but the first pair is chiffre2g with
            ' chiffre1d, and the second pair is chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calc As New calculseul

                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction ordering example: chiffre2g 4 and chiffre1d 7 give 4 > 7 false,
                    ' so the row reads "7 - 4".
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If

                '--------------------------------------------------------------
                'ajout des deuxieme et troisieme nombres à la fenetre calculseul
                '--------------------------------------------------------------

                If trd2 = 1 Then
                    ' Second row for the right-side dock: chiffre3d against chiffre1g, with the
                    ' same sign selection driven by operation.
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    ' Third row, built from chiffre4h and chiffre1b exactly as in the other two
                    ' paths.
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If


                ' Unused rows get "/" placeholders and disabled answer fields, keyed on trd2 and
                ' trh2 for this path.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' si la multiplication a un chiffre
                If chiffremultiple = 1 Then
                    ' The multiplier prefix is applied the same way, keyed on this path's flags.
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        '/////////////////////////////trg1 et trg2 ou trg3 est déclaré et on incremente en haut de 53

        If trg1 = 0 And trg2 = 0 Then
            ' Last attempt, reached only if neither side dock succeeded. It looks for a laid piece
            ' about 53 px below the dropped one.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical offset is Top − ctrl.Top + 53 within ±10. For
                                ' example, a neighbour at Top 300 and the piece at Top 250 give
                                ' 250 − 300 + 53 = 3, which matches, and the Left values must also
                                ' be within 10 px.
                                If triangle8_5.Top - ctrl.Top + 53 <= 10 And triangle8_5.Top - ctrl.Top + 53 >= -10 And triangle8_5.Left - ctrl.Left <= 10 And triangle8_5.Left - ctrl.Left >= -10 Then
                                    ' The lower neighbour's h key must give couleur 2 or 4. Its
                                    ' number becomes chiffre2h, paired with chiffre1b in the first
                                    ' row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps to exactly 53 px above the neighbour, at
                                        ' the same Left, so the following equality checks line up.
                                        triangle8_5.Top = ctrl.Top - 53
                                        triangle8_5.Left = ctrl.Left
                                        triangle8_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_5.Top = triangle8_2.Top
                                        triangle8_5.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' boucle a droite apres trg3
            If trg3 = 1 Then
                ' Checks for a laid piece exactly 30 px to the left, through its d key. A match
                ' stores chiffre3d and sets trd3.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_5.Left - 30 = ctrl2.Left And triangle8_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' boucle a gauche apres trg3
            If trg3 = 1 Then
                ' Checks for a laid piece exactly 30 px to the right, through its g key. A match
                ' stores chiffre3g and also sets trd3.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_5.Left + 30 = ctrl3.Left And triangle8_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle8_5.Top = triangle8_2.Top
                                            triangle8_5.Left = triangle8_2.Left
                                            triangle8_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap guard: a laid odd-numbered piece at the identical position sends
            ' triangle8_5 back and ends the handler.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ' boucle triangle inferieur 
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_5.Top = ctrl4.Top And triangle8_5.Left = ctrl4.Left And ctrl4.Name <> "triangle8_5" Then
                                    triangle8_5.Enabled = True
                                    triangle8_5.Top = triangle8_2.Top
                                    triangle8_5.Left = triangle8_2.Left
                                    triangle8_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window for the lower-neighbour dock starts with chiffre2h against chiffre1b. Row
            ' two uses chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim calc As New calculseul

                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction, chiffre2h is placed first only if it is strictly greater
                    ' than chiffre1b (1). Otherwise 1 leads.
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ":"
                End If

                '--------------------------------------------------------------
                'ajout des deuxieme et troisieme nombres à la fenetre calculseul
                '--------------------------------------------------------------

                If trd3 = 1 Then
                    ' The second row uses chiffre3d and chiffre1g whenever trd3 was set, whichever
                    ' of the two side checks set it.
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If


                ' Rows whose flag is still 0 are blanked with "/" and their answer fields
                ' disabled, as in the other paths.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' si la multiplication a un chiffre
                If chiffremultiple = 1 Then
                    ' The multiplier prefix is applied per active row, keyed on trd3 and trh3.
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' compteurtriangle rises once per successful dock, whichever path succeeded, and its value
        ' is shown in the compteur control.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no first contact at all, the piece is moved onto triangle8_2's Top and Left.
        ' Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_5.Top = triangle8_2.Top
            triangle8_5.Left = triangle8_2.Left
        End If
    End Sub
End Class
