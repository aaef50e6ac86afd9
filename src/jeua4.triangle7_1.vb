' Handles the release of the draggable triangle triangle7_1 on Panel1. A right release brings back
' the spare copy triangle7_2. A left release tries to dock the piece against a triangle that is
' already placed, then opens a calculseul form built from the numbers on the touching sides.
' Docking is tried in a fixed order (anchor on the left, then on the right, then below), and only
' the first anchor found leads on to the searches for more neighbours. Each neighbour is found by
' building control names and scanning Panel1.Controls, and its side colour and number are read
' through the couleur1/couleur_triangle and chiffre/chiffrage pairs that live outside this
' handler. A wrong colour, or an overlap with a placed odd-numbered triangle, sends the piece back
' to triangle7_2's position and ends the handler without counting a move.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua4
	Inherits System.Windows.Forms.Form

    'déplacement du triangle souris cliquée
    Private Sub triangle7_1_MouseUpEvent(eventSender As Object, eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_1.MouseUpEvent

        ' The event reports button 1 for left and 2 for right. A right release swaps in triangle7_2,
        ' and the checks below do not run.
        If eventArgs.button = 2 Then 'clic droit
            ' Right release: the moving copy is hidden and the spare at the origin is shown in
            ' front. No flags, numbers or counters are touched, because the handler exits before
            ' they are reset.
            triangle7_1.Visible = False
            triangle7_2.Visible = True
            'et réaffiche le triangle d'origine
            triangle7_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears the drag flag. Any button value other than 2 still runs through all
        ' the docking checks below.
        If eventArgs.button = 1 Then 'clic gauche
            _mouseDown = False
        End If

        'total des cotés lors d'un déplacement de triangle
        trg1 = 0 'indicateur triangle posé sur le carré gauche
        ' All nine flags are cleared on each release that reaches this point, so an earlier drop
        ' can't leak into this one. Suffixes 1, 2 and 3 belong to the three docking branches
        ' below: left anchor, right anchor and anchor below.
        trd1 = 0 'indicateur triangle posé sur le carré droit
        trh1 = 0 'indicateur triangle posé sur le carré en haut
        trg2 = 0 'indicateur triangle posé sur le carré gauche
        trd2 = 0 'indicateur triangle posé sur le carré droit
        trh2 = 0 'indicateur triangle posé sur le carré en haut
        trg3 = 0 'indicateur triangle posé sur le carré gauche
        trd3 = 0 'indicateur triangle posé sur le carré droit
        trh3 = 0 'indicateur triangle posé sur le carré en haut
        ' The three numbers carried by this triangle: 3 for its left side, 5 for its right side,
        ' and 2 (chiffre1b) for the side that meets a vertical neighbour. Each row of a
        ' calculation pairs one of them with the touching side of a neighbour.
        chiffre1g = 3 'valeur initiale des chiffres à additionner
        chiffre1d = 5 'valeur initiale des chiffres à additionner
        chiffre1b = 2 'valeur initiale des chiffres à additionner

        'gauche
        For a = 1 To 61
            ' Only names ending in _2, _4 or _6 are tried as neighbours, for triangle numbers 1 to
            ' 61. A name with no matching control simply never matches in the scan.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' For each of the 183 built names, every control of Panel1 is compared by name.
                ' The scan does not stop at the first hit, so a later control that also fits can
                ' override an earlier one.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (disabled) and must sit above the socle
                        ' by at least one triangle height. Pieces still resting on the socle are
                        ' never docked to.
                        If ctrl.Enabled = False And _
                        ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d", the right-side entry of
                            ' that neighbour. couleur1 is set before couleur_triangle runs, and
                            ' couleur is tested after it.
                            couleur1 = "coul" & (VB.Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' Snap window: triangle7_1 must be within 10 px vertically of the
                            ' neighbour and within 10 px of a point 30 px to its right. Example:
                            ' ctrl at Left 80, Top 200 and triangle7_1 at Left 115, Top 195 gives
                            ' 115-110=5 and 195-200=-5, both inside ±10.
                            If triangle7_1.Top - ctrl.Top <= 10 And triangle7_1.Top - ctrl.Top >= -10 And triangle7_1.Left - (ctrl.Left + 30) <= 10 And triangle7_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' A join with the neighbour's right side accepts only colours 2
                                ' and 4. Any other colour inside the snap window rejects the whole
                                ' drop.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is set to the same key before chiffrage runs, and
                                    ' the neighbour's number is then taken from chiffred. It is
                                    ' kept as chiffre2d for row 1 of the calculation.
                                    chiffre = "coul" & (VB.Mid(triangle, 9, 12)) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped exactly onto the offset so that the
                                    ' later exact-equality tests (±30 on Left, +53 on Top) can
                                    ' find further neighbours. Disabling it marks it as placed,
                                    ' the same test used above for neighbours.
                                    triangle7_1.Top = ctrl.Top
                                    triangle7_1.Left = ctrl.Left + 30
                                    triangle7_1.Enabled = False
                                    ' trg1 gates the two follow-up searches, the first calculation
                                    ' form and the move counter.
                                    trg1 = 1
                                Else
                                    'si erreur de couleur, alors le triangle revient
                                    'a sa place initiale
                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left
                                    ' Leaving here skips the overlap guard, the calculation form
                                    ' and the move counter.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next
        Next

        'chercher l'origine du triangle sur le carré gauche
        'qui peut être une droite dans un chiffre à additionner
        'ceci donc pour les additions ou les soustractions
        'ou des gauches pour les équations du type 5-x=3
        '-------------------------------------------------
        If trg1 = 1 Then
            ' Second neighbour for the left-anchored piece: a placed control exactly 30 px to the
            ' right on the same row, read through its left-side key ("g"). There is no socle test
            ' and no ±10 tolerance here, because the piece is already snapped.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (VB.Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                If triangle7_1.Left + 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
                                ' Colours 3 and 4 are accepted on this join, and the number goes
                                ' to chiffre3g for row 2.
                                If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" & (VB.Mid(triangle2, 9, 12)) & "g"
                                chiffrage()
                                chiffre3g = chiffreg
                                trd1 = 1
                                Else
                                    'si erreur de couleur, alors le triangle revient
                                    'a sa place initiale
                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left
                                    ' Re-enabled because the anchor step had disabled it. Without
                                    ' this, the piece would stay locked at the origin.
                                    triangle7_1.Enabled = True
                                    Exit Sub
                                End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next
            Next
        End If

        'chercher l'origine du triangle sur le carré gauche
        '---------------------------------------------------
        If trg1 = 1 Then
            ' Third neighbour: a placed control 53 px lower in the same column, read through its
            ' "h" key. Colours 1 and 4 are accepted, and its number becomes chiffre4h for row 3.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (VB.Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()
                                If triangle7_1.Top + 53 = ctrl3.Top And triangle7_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (VB.Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        'si erreur de couleur, alors le triangle revient
                                        'a sa place initiale
                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left
                                        triangle7_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next
            Next
        End If

        'ici on met le triangle 7 en position disponible, ceci pour tester toutes les positions
        '--------------------------------------------------------------------------------------
        For h = 1 To 61
            ' Overlap guard: names ending in _1, _3 or _5 are checked for a placed control at
            ' exactly the same Top and Left. triangle7_1 matches its own name, so it is excluded
            ' by the name test. This guard runs even when no anchor was found.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then
                                'remettre le triangle7_1 au début
                                triangle7_1.Enabled = True
                                ' An overlap returns the piece to the origin and re-enables it.
                                ' Exit Sub then skips the form and the counter, even though trg1
                                ' may already be 1.
                                triangle7_1.Top = triangle7_2.Top
                                triangle7_1.Left = triangle7_2.Left
                                triangle7_1.Enabled = True
                                Exit Sub 'stop
                            End If
                        End If
                    End If
                Next ctrl4
            Next
        Next

        'si triangle est bien mit dans le carré gauche, alors on fait les calculs
        '------------------------------------------------------------------------
        If trg1 = 1 Then

            ' Each successful left-anchored drop opens a new calculseul window. Show is modeless,
            ' so fields are filled after the window appears and several windows can stay open.
            ' Only operands, signs and the disabling of unused boxes are written here.
            Dim calcul As New calculseul
            calcul.Show()
            'addition
            '--------
            If operation = 1 Then
                ' Row 1 pairs the left anchor's right-side number with this triangle's left-side
                ' 3, always in that order for addition.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
                'soustraction
            ElseIf operation = 2 Then
                ' The larger operand goes first. chiffre2d=7 gives "7 - 3", and chiffre2d=2 gives
                ' "3 - 2". Equal values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"
                'multiplication
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd lies in [0,1), so 2*Rnd()+1 lies in [1,3)
                ' and Int gives 1 or 2 with equal odds: the order of the factors is a coin toss.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
                'division
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first. For example, 8 and 3 are shown as
                ' "8 : 3", and 2 and 3 as "3 : 2".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            '-----------------------------------------------------------------------
            If trd1 = 1 Then
                'addition
                If operation = 1 Then
                    ' Row 2 is filled only when a right neighbour was found. Its left-side number
                    ' (chiffre3g) is set against this triangle's right-side 5, with the same
                    ' ordering rules as row 1.
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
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
                    ' Each row draws its own coin toss, so rows of one form can show different
                    ' factor orders.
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
            '-----------------------------------------------------------------------
            If trh1 = 1 Then
                'addition
                If operation = 1 Then
                    ' Row 3 sets the vertical neighbour's chiffre4h against chiffre1b (2).
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            '--------------------------------------------------------------------------------------
            If trd1 = 0 Then
                ' A row with no neighbour shows "/" in both operands and the result, and its
                ' result box is disabled.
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
            ' The total is disabled only when both extra rows are missing, which means only the
            ' anchor join was made.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operands of each active row get the prefix
            ' nombrechiffre & " x". For example, nombrechiffre 4 shows "4 x". Rows shown as "/"
            ' are left without it.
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
        '-------------------------------------------------------------------------------------------

        If trg1 = 0 Then
            'droite
            For a = 1 To 61
                ' Right-anchor branch, reached only when no left anchor was found. The scan is the
                ' same, but the window is centred 30 px to the left of the neighbour, so
                ' triangle7_1 sits on its left and meets its "g" side.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And _
                            ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (VB.Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' Example: ctrl.Left 200 gives the target 170. triangle7_1 at Left
                                ' 178 is 8 px off, inside ±10, and snaps to 170.
                                If triangle7_1.Top - ctrl.Top <= 10 And triangle7_1.Top - ctrl.Top >= -10 And triangle7_1.Left - (ctrl.Left - 30) <= 10 And triangle7_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colours 3 and 4 are accepted here, and the neighbour's
                                    ' number is kept as chiffre2g for row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (VB.Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_1.Top = ctrl.Top
                                        triangle7_1.Left = ctrl.Left - 30
                                        triangle7_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here and is never cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        'si erreur de couleur, alors le triangle revient
                                        'a sa place initiale
                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            ' Second neighbour for the right-anchored piece: a placed control exactly 30 px to the
            ' left, read through its "d" key. Colours 2 and 4 are accepted, and the number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (VB.Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle7_1.Left - 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (VB.Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            'si erreur de couleur, alors le triangle revient
                                            'a sa place initiale
                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If
            ' Vertical neighbour 53 px below, with the same key, colours and target variable
            ' chiffre4h as in the left-anchored case.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (VB.Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()
                                    If triangle7_1.Top + 53 = ctrl3.Top And triangle7_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (VB.Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            'si erreur de couleur, alors le triangle revient
                                            'a sa place initiale
                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If

            'ici on met le triangle 7 en position disponible, ceci pour tester toutes les positions
            '--------------------------------------------------------------------------------------
            For h = 1 To 61
                ' The same overlap guard runs again after the right-anchor searches. A hit returns
                ' the piece before any form opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then
                                    'remettre le triangle7_1 au début
                                    triangle7_1.Enabled = True
                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left
                                    triangle7_1.Enabled = True
                                    Exit Sub 'stop
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next

            'partie droite
            'si triangle est bien mit dans le carré droit, alors on fait les calculs
            '------------------------------------------------------------------------
            If trg2 = 1 Then


                ' In this form, row 1 pairs the right anchor's number with the right-side 5, row 2
                ' pairs the left neighbour's chiffre3d with the left-side 3, and row 3 pairs
                ' chiffre4h with chiffre1b.
                Dim calcul2 As New calculseul
                calcul2.Show()
                'addition
                '--------
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                    'soustraction
                ElseIf operation = 2 Then
                    ' The ordering rules are the same as in the first form: larger first for
                    ' subtraction and division, coin toss for multiplication.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                    'multiplication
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
                    'division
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
                '-----------------------------------------------------------------------
                If trd2 = 1 Then
                    'addition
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
                '-----------------------------------------------------------------------
                If trh2 = 1 Then
                    'addition
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                '--------------------------------------------------------------------------------------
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
                ' The prefix is applied only to the rows in use, as in the first form.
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

        'ici on cherche l'origine du triangle sur le carré haut
        '--------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Third branch, used only when neither side anchored.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And _
                            ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (VB.Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()
                                ' The test rearranges to Top ≈ ctrl.Top − 53 and Left ≈ ctrl.Left,
                                ' each within ±10. Example: ctrl.Top 300 and triangle7_1.Top 250
                                ' gives 250−300+53 = 3, inside the window, and the piece snaps to
                                ' Top 247.
                                If triangle7_1.Top - ctrl.Top + 53 <= 10 And triangle7_1.Top - ctrl.Top + 53 >= -10 And triangle7_1.Left - ctrl.Left <= 10 And triangle7_1.Left - ctrl.Left >= -10 Then
                                    ' Colours 1 and 4 are accepted through the neighbour's "h"
                                    ' key, and its number is kept as chiffre2h for row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (VB.Mid(triangle, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh 'sous total htotal
                                        triangle7_1.Top = ctrl.Top - 53
                                        triangle7_1.Left = ctrl.Left
                                        triangle7_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        'si erreur de couleur, alors le triangle revient
                                        'a sa place initiale
                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            If trg3 = 1 Then
                ' Side neighbours of the piece anchored from below. First, a control exactly 30 px
                ' to the left is read through its "d" key; colours 2 or 4 are accepted and its
                ' number goes to chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (VB.Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle7_1.Left - 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (VB.Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'si erreur de couleur, alors le triangle revient
                                            'a sa place initiale
                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If
            If trg3 = 1 Then
                ' Next, a control exactly 30 px to the right is read through its "g" key, with
                ' colours 3 or 4 accepted. Both side searches set trd3, so either one turns on row
                ' 2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (VB.Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If triangle7_1.Left + 30 = ctrl3.Left And triangle7_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (VB.Mid(triangle2, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            'si erreur de couleur, alors le triangle revient
                                            'a sa place initiale
                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If


            'ici on met le triangle 7 en position disponible, ceci pour tester toutes les positions
            '--------------------------------------------------------------------------------------
            For h = 1 To 61
                ' Overlap guard for this branch, with the same rule and the same early return as
                ' before.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then
                                    'remettre le triangle7_1 au début
                                    triangle7_1.Enabled = True
                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left
                                    triangle7_1.Enabled = True
                                    Exit Sub 'stop
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next
            'ici on fait les calculs
            If trg3 = 1 Then

                ' Row 1 pairs the lower anchor's chiffre2h with chiffre1b. Row 2 is written when
                ' trd3 is 1, and row 3 only when trh3 is 1.
                Dim calcul3 As New calculseul
                calcul3.Show()
                'addition
                '--------
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                    'soustraction
                ElseIf operation = 2 Then
                    ' The larger operand goes first here too. For example, chiffre2h 6 against 2
                    ' shows "6 - 2".
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                    'multiplication
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                    'division
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                '-----------------------------------------------------------------------
                If trd3 = 1 Then
                    'addition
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
                '-----------------------------------------------------------------------
                If trh3 = 1 Then
                    'addition
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                '--------------------------------------------------------------------------------------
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
                ' The nombrechiffre prefix is applied to the active rows only.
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
        '-------------------------------------------------------------------------------------------------------------------

        'compteur de mouvement de triangles
        '----------------------------------------
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' A move is counted only when one of the three anchors was found and no early exit
            ' happened. The running count is shown in compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor at all: the piece goes back to triangle7_2's position, and its Enabled
            ' state is left unchanged.
            triangle7_1.Top = triangle7_2.Top
            triangle7_1.Left = triangle7_2.Left

        End If

    End Sub
End Class
