' Handles releasing the mouse over the draggable piece triangle14_5 on Panel1. A right click swaps
' it for triangle14_6; any other release tries to snap it beside a triangle already placed on the
' board. Three placements are tried in order, each only if the previous one found no anchor:
' anchor on its left, anchor on its right, then anchor below it. After each snap the other sides
' are checked against neighbours at fixed offsets of 30 pixels across and 53 pixels down. Side
' colours and numbers come through the shared fields couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreh via couleur_triangle and chiffrage, so each input must be set
' right before its call and read right after. A mismatch sends the piece back to triangle14_2's
' position; a success opens a Calculseul window with operand pairs from the touching sides and
' increments the counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the piece. The trg*, trd* and trh* flags it relies on are
    ''' class fields, so they are zeroed below before any scan reads them.
    ''' </summary>
    Private Sub triangle14_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_5.MouseUpEvent
        ' One window variable per placement case: fenetre for an anchor on the left, fenetre1 for
        ' one on the right, fenetre2 for one below. At most one is created per drop, because each
        ' later case runs only when the earlier ones found no anchor.
        Dim fenetre As calculseul, fenetre1 As calculseul, fenetre2 As calculseul
        ' In these VB6-style mouse events, button code 2 is the right button. It toggles the piece
        ' to its alternate control triangle14_6 instead of trying to place it.
        If e.button = 2 Then
            triangle14_5.Visible = False
            triangle14_6.Visible = True
            ' BringToFront raises triangle14_6 above the other controls in the panel so it is not
            ' hidden behind pieces already drawn there.
            triangle14_6.BringToFront()
            ' Leaving here skips placement entirely, so a right click never opens a calculation
            ' window or changes the counter.
            Exit Sub
        End If
        ' Only a left-button release clears the shared drag flag; any button other than 1 or 2
        ' still falls through to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which anchoring case succeeded; trd* and trh* record whether
        ' a further side neighbour matched in that case. All nine start at 0 so that a value left
        ' from an earlier drop cannot open a window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Numbers carried on this piece's own sides, with suffixes g, d and b. Each is later
        ' paired with the facing side number of a neighbour to form one exercise line; for example
        ' chiffre1g = 6 is paired with chiffre2d from an anchor on the left. These are class
        ' fields, so they are set on every drop.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 6
        '*************************************************************************************************************************************
        'comparaison avec les triangles à gauche 
        '*************************************************************************************************************************************
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Builds names such as "triangle27_4". Each name is compared against every control
                ' in Panel1, so this scan makes 61 × 3 full passes over the panel.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Enabled = False marks a triangle as fixed on the board; this handler
                        ' disables triangle14_5 itself when it snaps. The Top test ignores any
                        ' disabled piece whose top is less than one triangle height above socle1's
                        ' top, or lower.
                        If ctrl.enabled = False And ctrl.Top < socle1.Top - triangle1_1.height Then
                            ' Mid from position 9 strips the 8-character "triangle" prefix, so
                            ' "triangle27_4" gives "27_4" and couleur1 becomes "coul27_4d". The
                            ' trailing letter chooses which side of the target is read, here d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle takes its input through couleur1, and the test
                            ' below reads the shared couleur, so couleur1 must be set immediately
                            ' before this call.
                            couleur_triangle()
                            ' Snap tolerance is ±10 pixels on both axes around the slot at
                            ' (ctrl.Left + 30, ctrl.Top). Example: target at Left 100, Top 200 and
                            ' drop at Left 135, Top 195 give 135 − 130 = 5 and 195 − 200 = −5,
                            ' both in range, so the piece snaps to Left 130, Top 200.
                            If triangle14_5.Top - ctrl.Top <= 10 And triangle14_5.Top - ctrl.Top >= -10 And triangle14_5.Left - (ctrl.Left + 30) <= 10 And triangle14_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 3 and 4 accept a piece on a d side. Code 4 passes
                                ' every colour test in this handler, while 1, 2 and 3 each pass
                                ' only for the h, g and d side letters respectively.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage follows the same pattern, reading the name from
                                    ' chiffre; for a d side the result is then read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's d number is kept for the first exercise line,
                                    ' where it is paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The snap aligns the piece exactly, so the neighbour searches
                                    ' below can test Left and Top with plain equality.
                                    triangle14_5.Top = ctrl.Top
                                    triangle14_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The rollback branches
                                    ' in the neighbour scans below re-enable it when they undo
                                    ' this snap.
                                    triangle14_5.Enabled = False
                                    ' trg1 = 1 gates the neighbour scans and the window for this
                                    ' case and keeps cases 2 and 3 from running. The loops are not
                                    ' left on a match, so the remaining names are still scanned.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle14_2's
                                    ' position, used throughout as its resting place, and ends the
                                    ' handler before any window or counter update.
                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*************************************************************************************************************************************
        'comparaison avec les triangles à droite
        '*************************************************************************************************************************************
        If trg1 = 1 Then
            ' This scan uses the same even-numbered name set, but it has no socle1 height filter;
            ' any disabled candidate at the exact spot counts.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                ' The g suffix selects the neighbour's side that faces this piece,
                                ' matching colour codes 2 or 4 tested below.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the piece snapped to Left 130, Top 200, a
                                ' neighbour qualifies only at exactly Left 160, Top 200.
                                If triangle14_5.Left + 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored to be paired with chiffre1d in the window's
                                        ' second line.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoes the earlier snap: the piece goes back to
                                        ' triangle14_2's position and is re-enabled, because the
                                        ' snap had disabled it, so it can be dragged again.
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        triangle14_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '*************************************************************************************************************************************
        'comparaison avec les triangles en hauteur
        '*************************************************************************************************************************************
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a piece at Left 130, Top 200 matches only a neighbour
                                ' at Left 130, Top 253.
                                If triangle14_5.Top + 53 = ctrl3.Top And triangle14_5.Left = ctrl3.Left Then
                                    ' Colour codes 1 or 4 accept an h side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same rollback as for the right-hand neighbour: back to
                                        ' the resting position and enabled again.
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        triangle14_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '*************************************************************************************************************************************
        ' gestion couleur triangles sur lesquels le triangle n'est pasmappé
        '*************************************************************************************************************************************
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' The name test is needed because triangle14_5 is itself in this
                            ' odd-numbered set. Once snapped it is disabled and sits at its own
                            ' position, so without this test every successful snap would be
                            ' rejected here.
                            If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.name <> "triangle14_5" Then
                                triangle14_5.Enabled = True
                                triangle14_5.Top = triangle14_2.Top
                                triangle14_5.Left = triangle14_2.Left
                                triangle14_5.Enabled = True
                                ' Exiting here also skips the window and the counter, so an
                                ' overlapping drop counts as not placed.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*************************************************************************************************************************************
        '1 seul cote
        '*************************************************************************************************************************************
        If trg1 = 1 Then
            fenetre = New Calculseul
            ' Show is modeless, so the handler continues and fills the window's fields after it
            ' appears.
            fenetre.Show()
            ' Operation 1 is addition, keeping the order anchor number first, own number second.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first; for example chiffre2d = 3 and
                ' chiffre1g = 6 give 6 − 3. On a tie the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1) and
                ' (2 − 1 + 1) is 2, so mul is 1 or 2; for example Rnd = 0.7 gives Int(2.4) = 2,
                ' and the own number is shown first.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                ' For a product either operand order gives the same result, so only the displayed
                ' order varies.
                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"
            End If
            ' The second line pairs the right neighbour's chiffre3g with chiffre1d under the same
            ' four operator rules, and is filled only when that neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each multiplication line draws its own random order, so lines in one window
                    ' can be ordered differently.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ":"
                End If
            End If
            ' The third line pairs the lower neighbour's chiffre4h with chiffre1b and is filled
            ' only when trh1 is set.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = ":"
                End If
            End If
            ' A side with no neighbour has its operands and result box set to "/", and the result
            ' box is disabled so it cannot take input.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra neighbour matched; with at least
            ' one, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If
            ' When chiffremultiple is 1, m1 and m2 always get the text nombrechiffre & " x". m3/m4
            ' and m5/m6 get it only for matched lines; the others are left as they were.
            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '***************************************************************************************************************************************
        '2 cotes
        '***************************************************************************************************************************************
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            ' The same anchor filter as case 1 applies: disabled, and at least one
                            ' triangle height above socle1.
                            If ctrl.enabled = False And ctrl.Top < socle1.Top - triangle1_1.height Then
                                ' The g suffix selects the anchor's left side; colour codes 2 or 4
                                ' accept it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 pixel window, now around (ctrl.Left − 30, ctrl.Top).
                                ' Example: an anchor at Left 100 accepts drops with Left from 60
                                ' to 80 and snaps the piece to 70.
                                If triangle14_5.Top - ctrl.Top <= 10 And triangle14_5.Top - ctrl.Top >= -10 And triangle14_5.Left - (ctrl.Left - 30) <= 10 And triangle14_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number is paired with this piece's
                                        ' chiffre1d in the window's first line.
                                        chiffre2g = chiffreg
                                        triangle14_5.Top = ctrl.Top
                                        triangle14_5.Left = ctrl.Left - 30
                                        triangle14_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap the anchor lies 30 pixels to the right, so the other horizontal
            ' neighbour is sought exactly 30 pixels to the left. Its d side is read (codes 3 or 4)
            ' into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a piece at Left 70, Top 200 matches a neighbour at
                                    ' Left 40, Top 200.
                                    If triangle14_5.Left - 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The snap had disabled the piece, so the rollback
                                            ' re-enables it as well as sending it home.
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*************************************************************************************************************************************
            'comparaison avec les triangles en hauteur
            '*************************************************************************************************************************************
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle14_5.Top + 53 = ctrl3.Top And triangle14_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*************************************************************************************************************************************
            ' gestion couleur triangles sur lesquels le triangle n'est pas mappé
            '*************************************************************************************************************************************
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                ' Excluding triangle14_5 by name again stops the snapped, disabled
                                ' piece from matching itself.
                                If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.name <> "triangle14_5" Then
                                    triangle14_5.Enabled = True
                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left
                                    triangle14_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '*************************************************************************************************************************************
            '2 cotes
            '*************************************************************************************************************************************
            If trg2 = 1 Then
                fenetre1 = New Calculseul
                fenetre1.Show()
                If operation = 1 Then
                    fenetre1.chiffre1.Text = chiffre2g
                    fenetre1.chiffre2.Text = chiffre1d
                    fenetre1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction; for example chiffre2g = 12 and chiffre1d
                    ' = 9 give 12 − 9.
                    If chiffre2g > chiffre1d Then
                        fenetre1.chiffre1.Text = chiffre2g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g
                    End If
                    fenetre1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' mul is 1 or 2 as in case 1; 1 keeps the anchor's number first.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        fenetre1.chiffre1.Text = chiffre2g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g
                    End If
                    fenetre1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division follows the subtraction ordering, so the larger operand is on the
                    ' left of ":".
                    If chiffre2g > chiffre1d Then
                        fenetre1.chiffre1.Text = chiffre2g
                        fenetre1.chiffre2.Text = chiffre1d
                    Else
                        fenetre1.chiffre1.Text = chiffre1d
                        fenetre1.chiffre2.Text = chiffre2g
                    End If
                    fenetre1.signe1.Text = ":"
                End If
                ' Filled only if the left-hand neighbour matched in case 2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre1.chiffre3.Text = chiffre3d
                        fenetre1.chiffre4.Text = chiffre1g
                        fenetre1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre1.chiffre3.Text = chiffre3d
                            fenetre1.chiffre4.Text = chiffre1g
                        Else
                            fenetre1.chiffre3.Text = chiffre1g
                            fenetre1.chiffre4.Text = chiffre3d
                        End If
                        fenetre1.signe2.Text = ":"
                    End If
                End If
                ' Filled only if the lower neighbour matched in case 2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre1.chiffre5.Text = chiffre4h
                        fenetre1.chiffre6.Text = chiffre1b
                        fenetre1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre1.chiffre5.Text = chiffre4h
                            fenetre1.chiffre6.Text = chiffre1b
                        Else
                            fenetre1.chiffre5.Text = chiffre1b
                            fenetre1.chiffre6.Text = chiffre4h
                        End If
                        fenetre1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            fenetre1.chiffre5.Text = chiffre4h
                            fenetre1.chiffre6.Text = chiffre1b
                        Else
                            fenetre1.chiffre5.Text = chiffre1b
                            fenetre1.chiffre6.Text = chiffre4h
                        End If
                        fenetre1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre1.chiffre5.Text = chiffre4h
                            fenetre1.chiffre6.Text = chiffre1b
                        Else
                            fenetre1.chiffre5.Text = chiffre1b
                            fenetre1.chiffre6.Text = chiffre4h
                        End If
                        fenetre1.signe3.Text = ":"
                    End If
                End If
                ' Unmatched lines are shown as "/" and their result boxes disabled, exactly as in
                ' case 1.
                If trd2 = 0 Then
                    fenetre1.chiffre3.Text = "/"
                    fenetre1.chiffre4.Text = "/"
                    fenetre1.resultat2.Text = "/"
                    fenetre1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre1.chiffre5.Text = "/"
                    fenetre1.chiffre6.Text = "/"
                    fenetre1.resultat3.Text = "/"
                    fenetre1.resultat3.Enabled = False
                End If
                ' The total box is disabled only when both extra lines are unmatched.
                If trd2 = 0 And trh2 = 0 Then
                    fenetre1.total.Text = "/"
                    fenetre1.total.Enabled = False
                End If
                ' The nombrechiffre prefix is applied to the first line always, and to the other
                ' lines only if they were filled.
                If chiffremultiple = 1 Then
                    fenetre1.m1.Text = nombrechiffre & " x"
                    fenetre1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre1.m3.Text = nombrechiffre & " x"
                        fenetre1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre1.m5.Text = nombrechiffre & " x"
                        fenetre1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '***************************************************************************************************************************************
        'trois cotés
        '***************************************************************************************************************************************
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            ' Same anchor filter as the other cases: disabled and at least one
                            ' triangle height above socle1.
                            If ctrl.enabled = False And ctrl.Top < socle1.Top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Vertical offset of 53: (piece.Top − ctrl.Top) + 53 must be
                                ' within ±10. Example: anchor at Top 300, Left 100 and drop at Top
                                ' 240, Left 95 give −60 + 53 = −7 and −5, so the piece snaps to
                                ' Top 247, Left 100.
                                If (triangle14_5.Top - ctrl.Top) + 53 <= 10 And (triangle14_5.Top - ctrl.Top) + 53 >= -10 And triangle14_5.Left - ctrl.Left <= 10 And triangle14_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h number is paired with chiffre1b in the
                                        ' window's first line.
                                        chiffre2h = chiffreh
                                        triangle14_5.Top = ctrl.Top - 53
                                        triangle14_5.Left = ctrl.Left
                                        triangle14_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_5.Top = triangle14_2.Top
                                        triangle14_5.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap, look exactly 30 pixels to the left for a neighbour whose d side
            ' (codes 3 or 4) faces this piece. A match stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a piece at Left 100, Top 247 matches a neighbour at
                                    ' Left 70, Top 247.
                                    If triangle14_5.Left - 30 = ctrl2.Left And triangle14_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*************************************************************************************************************************************
            'comparaison avec les triangles en hauteur
            '*************************************************************************************************************************************
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Example: a piece at Left 100, Top 247 matches a neighbour at
                                    ' Left 130, Top 247.
                                    If triangle14_5.Left + 30 = ctrl3.Left And triangle14_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' Rollback as elsewhere: the snapped piece goes home
                                            ' and is enabled again.
                                            triangle14_5.Top = triangle14_2.Top
                                            triangle14_5.Left = triangle14_2.Left
                                            triangle14_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            '*************************************************************************************************************************************
            ' gestion couleur triangles sur lesquels le triangle n'est pas mappé
            '*************************************************************************************************************************************
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle14_5.Top = ctrl4.Top And triangle14_5.Left = ctrl4.Left And ctrl4.name <> "triangle14_5" Then
                                    triangle14_5.Enabled = True
                                    triangle14_5.Top = triangle14_2.Top
                                    triangle14_5.Left = triangle14_2.Left
                                    triangle14_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Case 3 window: the first line pairs chiffre2h with chiffre1b. The second and third
            ' lines are driven by trd3 and trh3 with the same operator rules as the other cases.
            If trg3 = 1 Then
                fenetre2 = New Calculseul
                fenetre2.Show()
                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2h
                    fenetre2.chiffre2.Text = chiffre1b
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction, with a tie putting chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        fenetre2.chiffre1.Text = chiffre2h
                        fenetre2.chiffre2.Text = chiffre1b
                    Else
                        fenetre2.chiffre1.Text = chiffre1b
                        fenetre2.chiffre2.Text = chiffre2h
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' mul is 1 or 2; 1 keeps the anchor's number first.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2h
                        fenetre2.chiffre2.Text = chiffre1b
                    Else
                        fenetre2.chiffre1.Text = chiffre1b
                        fenetre2.chiffre2.Text = chiffre2h
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre2.chiffre1.Text = chiffre2h
                        fenetre2.chiffre2.Text = chiffre1b
                    Else
                        fenetre2.chiffre1.Text = chiffre1b
                        fenetre2.chiffre2.Text = chiffre2h
                    End If
                    fenetre2.signe1.Text = ":"
                End If
                ' The second line uses chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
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
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                ' The third line pairs chiffre4h with chiffre1b when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4h
                        fenetre2.chiffre6.Text = chiffre1b
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre2.chiffre5.Text = chiffre4h
                            fenetre2.chiffre6.Text = chiffre1b
                        Else
                            fenetre2.chiffre5.Text = chiffre1b
                            fenetre2.chiffre6.Text = chiffre4h
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched lines are blanked with "/" and their result boxes disabled.
                If trd3 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If
                ' The total box is disabled only when both extra lines are unmatched.
                If trd3 = 0 And trh3 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If
                ' The prefix is applied to filled lines only, plus m1 and m2 always.
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '*************************************************************************************************************************************
        'compteur triangle
        '*************************************************************************************************************************************
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor found in any case, the piece returns to triangle14_2's position. No
        ' branch of this handler disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_5.Top = triangle14_2.Top
            triangle14_5.Left = triangle14_2.Left
        End If

    End Sub

End Class
