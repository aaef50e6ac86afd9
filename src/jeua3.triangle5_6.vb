' Handles the mouse release on the draggable piece triangle5_6 in Panel1. A right click swaps it
' for triangle5_1. Otherwise the piece tries to snap beside a triangle that is already placed,
' which the code recognises by Enabled = False. Three anchor searches are tried in turn: to the
' right of a placed piece, to its left, then below it. The first one that matches locks the piece
' and checks its other sides against exact neighbours, using the shared couleur1/couleur and
' chiffre fields. A colour mismatch sends the piece back to triangle5_1's spot; a success opens a
' calculseul form with one operation per touching side and raises compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle5_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_6.MouseUpEvent
        ' The handler leaves after the swap, so the searches below do not run on triangle5_6.
        If e.button = vbRightButton Then 'from cam from clique droit
            ' Hiding this piece and showing triangle5_1 in its place turns the drop into a swap.
            ' BringToFront puts the newly visible piece on top of Panel1's z-order so it is not
            ' covered by other triangles.
            triangle5_6.Visible = False
            triangle5_1.Visible = True
            triangle5_1.BringToFront()
            Exit Sub
        End If
        If e.button = vbLeftButton Then
            ' Only the left button clears _mouseDown. Any other non-right button still falls
            ' through to the placement logic below, so placement does not depend on which of those
            ' buttons was released.
            _mouseDown = False
        End If
        ' The tr flags are not declared in this method, so they keep their values between calls
        ' and must be cleared for each drop. trg, trd and trh mark the anchor side and the two
        ' other sides. Suffix 1, 2 or 3 marks the right-of, left-of and below anchor search.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's three sides. The form pairs them with neighbour
        ' values as follows: chiffre1g (8) with a d side, chiffre1d (7) with a g side, and
        ' chiffre1h (6) with a b side.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 6
        ' The first anchor search builds the 183 odd-suffixed names triangle1_1 to triangle61_5.
        ' For each name it walks every control in Panel1, so a name with no control is simply
        ' skipped, and the cost grows with names times controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is stored in the shared field triangle because the Mid calls below
                ' slice it.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test allows
                        ' snapping only while the piece is above socle1 by more than one triangle
                        ' height. For example, with socle1.Top = 500 and triangle1_1.Height = 60,
                        ' Top must be under 440.
                        If ctrl.Enabled = False And triangle5_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". The length 12 only caps
                            ' the slice. The trailing letter picks which side of the placed piece
                            ' is queried.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called right after couleur1 is set, and the
                            ' tests below read couleur. So couleur1 must be assigned before every
                            ' call, as each search here does.
                            couleur_triangle()
                            ' This is a tolerance window. The piece's Top must be within 10 pixels
                            ' of the placed piece's Top, and its Left within 10 pixels of
                            ' ctrl.Left + 30. For example, ctrl at Left 100, Top 200 accepts a
                            ' drop at Left 131, Top 195, because 131 - 130 = 1 and 195 - 200 = -5.
                            If triangle5_6.Top - ctrl.Top <= 10 And triangle5_6.Top - ctrl.Top >= -10 And triangle5_6.Left - (ctrl.Left + 30) <= 10 And triangle5_6.Left - (ctrl.Left + 30) >= -10 Then
                                'Ref1 : etoile du bas
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage follows the same pattern: chiffre names the side,
                                    ' and the number is read back from chiffred. The other
                                    ' searches read chiffreg or chiffreb to match the letter they
                                    ' append.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    'chiffre de gauche :
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the later
                                    ' neighbour searches use plain equality instead of a
                                    ' tolerance. Without it, they would almost never match.
                                    triangle5_6.Top = ctrl.Top
                                    triangle5_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test these searches use to recognise placed triangles.
                                    triangle5_6.Enabled = False
                                    ' trg1 = 1 enables the right and upper neighbour checks and
                                    ' the form for this path. It also stops the left-of and below
                                    ' anchor searches from running.
                                    trg1 = 1
                                Else
                                    ' When a placed piece is within tolerance but its d colour is
                                    ' not 2 or 4, the drop is refused. The piece jumps to
                                    ' triangle5_1's position, and Exit Sub skips the counter and
                                    ' the form.
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'recherche à droite 

        If trg1 = 1 Then
            ' The right-hand neighbour check runs only after the anchor snap. A placed piece must
            ' sit exactly 30 pixels further right at the same Top; no tolerance is used because
            ' both positions are already on the snapped grid.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is queried on its g side. Its number ends up in
                                ' chiffre3g, which the form pairs with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality: with this piece at Left 130, Top 200, only a
                                ' placed piece at Left 160, Top 200 qualifies.
                                If triangle5_6.Left + 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                    'go Ref2
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A refusal after the snap must also set Enabled back to
                                        ' True, because the anchor step disabled the piece.
                                        ' Without this, the piece would sit at triangle5_1's spot
                                        ' still marked as placed.
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        triangle5_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'recherche en haut

        If trg1 = 1 Then
            ' The upper neighbour check looks for a placed piece exactly 53 pixels higher at the
            ' same Left. It is queried on its b side, and colours 3 or 4 are accepted.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, this piece at Top 200 and Left 130 matches only a
                                ' placed piece at Top 147 and Left 130.
                                If triangle5_6.Top - 53 = ctrl3.Top And triangle5_6.Left = ctrl3.Left Then
                                    'go Ref2
                                    If couleur = 3 Or couleur = 4 Then
                                        ' The b-side number goes to chiffre4b, which the third
                                        ' pair of the form sets against chiffre1h.
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        triangle5_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'remise en place du triangle centrale lorsque le menu contextuel est utilisé

        For h = 1 To 61
            ' The overlap check scans the even-suffixed names (_2, _4, _6). If a placed one
            ' occupies exactly this piece's position, the drop is undone. It runs even when no
            ' anchor matched and before any form is created, so a rejected overlap neither opens a
            ' form nor counts.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle5_6 is itself even-suffixed
                            ' and, after a snap, disabled at its own position. Without the test,
                            ' it would always match itself and reject every drop.
                            If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                triangle5_6.Enabled = True
                                triangle5_6.Top = triangle5_1.Top
                                triangle5_6.Left = triangle5_1.Left
                                triangle5_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'suite des recherches pour les autres côtés ;
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each successful drop on this
            ' path. Its fields are then filled while it is already visible.
            Dim calcul As New calculseul
            calcul.Show()
            'premier triangle
            If operation = 1 Then
                ' Operation 1 writes the neighbour's number first, then this piece's, with a plus
                ' sign. For example, chiffre2d = 3 shows 3 + 8.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first. For example, chiffre2d = 5 and
                ' chiffre1g = 8 give 8 - 5, and equal values fall to the Else branch.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd() returns a value in [0, 1), so Rnd() * 2 +
                ' 1 lies in [1, 3) and Int gives 1 or 2. Either operand order is chosen with about
                ' equal chance.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                ' Division uses the same larger-first rule as subtraction. For example, 4 and 8
                ' show as 8 : 4.
                calcul.signe1.Text = ":"
            End If
            'deuxieme triangle
            If trd1 = 1 Then
                ' The second pair exists only when the right-hand neighbour matched. It pairs
                ' chiffre3g with chiffre1d (7) under the same operation rules.
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g = 9 against chiffre1d = 7 keeps the order 9 - 7; a 3
                    ' would flip it to 7 - 3.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    ' Multiplication uses its own random draw, so each pair can show a different
                    ' operand order.
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            'troisieme triangle
            If trh1 = 1 Then
                ' The third pair exists only when the upper neighbour matched. It pairs chiffre4b
                ' with chiffre1h (6).
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre4b = 2 with chiffre1h = 6 gives 6 - 2.
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            'modification quand les triangles ne sont pas utilisés :
            If trd1 = 0 Then
                ' A side without a neighbour shows "/" and its result field is disabled, so only
                ' touching sides can be answered on the form.
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                ' The third result is handled the same way when trh1 is 0. The two checks are
                ' independent, so either, both or neither can be blanked.
                calcul.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra pairs are missing, that is, when the
            ' anchor pair is the only one shown.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            'calcul multiple
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, the two fields of each active pair receive
                ' nombrechiffre followed by " x". Pairs that are absent keep their earlier text.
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
        'recherche a gauche

        If trg1 = 0 Then
            ' The second anchor search runs only when the first found nothing. It uses the same
            ' names and socle test, but the piece must fall within 10 pixels of ctrl.Left - 30,
            ' just left of a placed piece.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, ctrl at Left 200, Top 150 accepts a drop with Left
                                ' between 160 and 180 and Top between 140 and 160.
                                If triangle5_6.Top - ctrl.Top <= 10 And triangle5_6.Top - ctrl.Top >= -10 And triangle5_6.Left - (ctrl.Left - 30) <= 10 And triangle5_6.Left - (ctrl.Left - 30) >= -10 Then
                                    'Ref2 : etoile de gauche
                                    If couleur = 1 Or couleur = 4 Then
                                        ' The anchor is queried on its g side with colours 1 or 4.
                                        ' Its number, chiffre2g, is later paired with chiffre1d.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' The piece snaps 30 pixels left of the anchor. gauche is
                                        ' set to 1 only on this anchor path.
                                        triangle5_6.Top = ctrl.Top
                                        triangle5_6.Left = ctrl.Left - 30
                                        triangle5_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A colour mismatch here returns the piece without
                                        ' touching Enabled, because on this path the snap has not
                                        ' disabled it.
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' recherche a droite
            If trg2 = 1 Then
                ' With the anchor on the right, the other horizontal neighbour must sit exactly 30
                ' pixels to the left. It is queried on its d side with colours 2 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_6.Left - 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                        'go Ref2
                                        If couleur = 2 Or couleur = 4 Then
                                            ' Its number goes to chiffre3d, which the form pairs
                                            ' with chiffre1g (8).
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This refusal comes after the snap, so Enabled is
                                            ' restored as in the first path.
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'recherche en haut
            If trg2 = 1 Then
                ' The upper neighbour check is identical to the first path. It writes chiffre4b
                ' and sets trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle5_6.Top - 53 = ctrl3.Top And triangle5_6.Left = ctrl3.Left Then
                                        'go Ref2
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is the same as in the first path. It again runs before the form is
            ' built, so an overlapping drop opens nothing and adds nothing to the counter.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                    triangle5_6.Enabled = True
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    triangle5_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'suite des recherches pour les autres côtés ;
            If trg2 = 1 Then
                ' Form filling mirrors the first path with the sides swapped. chiffre2g pairs with
                ' chiffre1d (7), chiffre3d with chiffre1g (8), and chiffre4b with chiffre1h (6).
                Dim calcul As New calculseul
                calcul.Show()
                'premier triangle
                If operation = 1 Then
                    ' For example, operation 1 with chiffre2g = 2 shows 2 + 7.
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 9 against 7 keeps 9 - 7, and chiffre2g = 7 falls to
                    ' the Else branch and shows 7 - 7.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This random draw follows the same rules as in the first path and yields 1 or
                    ' 2 for each pair independently.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                'deuxieme triangle
                If trd2 = 1 Then
                    ' The second pair uses chiffre3d against chiffre1g (8). For example, addition
                    ' with chiffre3d = 4 shows 4 + 8.
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                'troisieme triangle
                If trh2 = 1 Then
                    ' The third pair uses chiffre4b against chiffre1h (6), exactly as in the first
                    ' path.
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                'modification quand les triangles ne sont pas utilisés :
                If trd2 = 0 Then
                    ' Unmatched pairs are blanked with "/" just as in the first path, so the form
                    ' looks the same whichever anchor was used.
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' The total is disabled only when neither extra neighbour matched.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                'calcul multiple
                If chiffremultiple = 1 Then
                    ' When chiffremultiple is 1, the " x" prefix is applied only to the pairs that
                    ' are present.
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
            '************************************************************************************************************************************************************************************************************************
            '************************                                                                                                            ********************************************************************************
            '************************						recherche en bas	triangle vers le bas														********************************************************************************
            '************************																												********************************************************************************
            '************************************************************************************************************************************************************************************************************************

            If trg1 = 0 And trg2 = 0 Then
                ' The third anchor search runs only when neither horizontal anchor matched. The
                ' piece must land within 10 pixels of a spot 53 pixels below a placed piece at the
                ' same Left. For example, ctrl at Top 200 accepts Top from 243 to 263.
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                ' The socle limit applies to this search as well, so a piece
                                ' dropped too low never snaps below another.
                                If ctrl.Enabled = False And triangle5_6.Top < (socle1.Top - triangle1_1.Height) Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle5_6.Top - ctrl.Top - 53 <= 10 And triangle5_6.Top - ctrl.Top - 53 >= -10 And triangle5_6.Left - (ctrl.Left) <= 10 And triangle5_6.Left - (ctrl.Left) >= -10 Then
                                        'go Question2a
                                        If couleur = 3 Or couleur = 4 Then
                                            ' The anchor is queried on its b side with colours 3
                                            ' or 4. Its number, chiffre2b, is later paired with
                                            ' chiffre1h (6).
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            ' The piece snaps exactly 53 pixels under the anchor
                                            ' so that the horizontal neighbour checks below can
                                            ' use equality.
                                            triangle5_6.Top = ctrl.Top + 53
                                            triangle5_6.Left = ctrl.Left
                                            triangle5_6.Enabled = False
                                            trg3 = 1
                                        Else
                                            ' A colour mismatch before any snap returns the piece
                                            ' without changing Enabled.
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' vers la droite
                If trg3 = 1 Then
                    ' A piece placed below has no upper neighbour check. Its horizontal neighbours
                    ' are sought instead: one exactly 30 pixels left, queried on its d side,
                    ' setting trd3 and chiffre3d.
                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle5_6.Left - 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                            'go Ref2
                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                ' This refusal follows the snap, so Enabled is
                                                ' restored before leaving.
                                                triangle5_6.Top = triangle5_1.Top
                                                triangle5_6.Left = triangle5_1.Left
                                                triangle5_6.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                ' vers la gauche
                If trg3 = 1 Then
                    ' The other horizontal neighbour sits exactly 30 pixels right and is queried
                    ' on its g side with colours 1 or 4. It fills chiffre4g and sets trh3.
                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle5_6.Left + 30 = ctrl3.Left And triangle5_6.Top = ctrl3.Top Then
                                            'go Ref2
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                chiffrage()
                                                ' On this path, the third pair comes from chiffre4g,
                                                ' not from chiffre4b as in the other two paths.
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                triangle5_6.Top = triangle5_1.Top
                                                triangle5_6.Left = triangle5_1.Left
                                                triangle5_6.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' The overlap check is the same as before and guards the below-anchor snap before
                ' its form is built.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                        triangle5_6.Enabled = True
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        triangle5_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                'suite des recherches pour les autres côtés ;
                'lancement du calcul
                If trg3 = 1 Then
                    ' The pairs for this path are chiffre2b with chiffre1h (6), chiffre3d with
                    ' chiffre1g (8), and chiffre4g with chiffre1d (7).
                    Dim calcul As New calculseul
                    calcul.Show()
                    If operation = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                        calcul.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, chiffre2b = 9 gives 9 - 6, while chiffre2b = 3 gives 6 - 3.
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        ' This is the same coin toss as in the other paths, deciding which operand
                        ' of the first pair is written first.
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = ":"
                    End If
                    'deuxieme triangle
                    If trd3 = 1 Then
                        ' The second pair uses chiffre3d against chiffre1g (8). For example,
                        ' division with chiffre3d = 2 shows 8 : 2.
                        If operation = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                            calcul.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(Rnd() * 2 + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = ":"
                        End If
                    End If
                    'troisieme triangle
                    If trh3 = 1 Then
                        ' The third pair uses chiffre4g against chiffre1d (7). For example,
                        ' subtraction with chiffre4g = 10 shows 10 - 7.
                        If operation = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                            calcul.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int(Rnd() * 2 + 1)
                            If mul = 1 Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = ":"
                        End If
                    End If
                    'modification quand les triangles ne sont pas utilisés :
                    If trd3 = 0 Then
                        ' Unmatched pairs on this path are blanked and disabled in the same way as
                        ' in the other two paths.
                        calcul.chiffre3.Text = "/"
                        calcul.chiffre4.Text = "/"
                        calcul.resultat2.Text = "/"
                        calcul.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        calcul.chiffre5.Text = "/"
                        calcul.chiffre6.Text = "/"
                        calcul.resultat3.Text = "/"
                        calcul.resultat3.Enabled = False
                    End If
                    ' Again, the total is disabled only when the anchor pair is the only one
                    ' shown.
                    If trd3 = 0 And trh3 = 0 Then
                        calcul.total.Text = "/"
                        calcul.total.Enabled = False
                    End If
                    'calcul multiple
                    If chiffremultiple = 1 Then
                        ' When chiffremultiple is 1, the " x" prefix is applied to the anchor pair
                        ' and to whichever neighbour pairs matched.
                        calcul.m1.Text = nombrechiffre & " x"
                        calcul.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calcul.m3.Text = nombrechiffre & " x"
                            calcul.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            calcul.m5.Text = nombrechiffre & " x"
                            calcul.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If
            End If
        End If
        ' This is reached only when no anchor search matched and no refusal exited early. The
        ' piece goes back to triangle5_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_6.Top = triangle5_1.Top
            triangle5_6.Left = triangle5_1.Left
        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each later search runs only while
        ' the earlier flags are 0. A successful drop therefore adds exactly one to
        ' compteurtriangle, which compteur then displays.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
