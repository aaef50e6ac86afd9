' Handles the mouse release on the draggable triangle29_1 piece of the jeua2 form: a right click
' swaps it for triangle29_2, and any other release tries to snap it against an already placed
' piece inside Panel1. Three placement cases are tried in a fixed order: to the right of a slot,
' to the left of one, then above one. The first case that snaps sets its trg flag, which gates
' that case's neighbour scans, its occupied-position check and the calculseul window it fills. The
' method talks to the rest of the form only through shared fields: couleur1 and chiffre are
' assigned before couleur_triangle() and chiffrage() run, and couleur, chiffred, chiffreg and
' chiffreh are read right after. The position of triangle29_2 is the home spot the piece goes back
' to whenever a drop is refused.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path ends one of three ways. The piece is sent back to triangle29_2's Top/Left and the
    ''' method exits early, or nothing snaps and the piece is sent home at the end, or a case snaps,
    ''' a calculseul window is shown and compteurtriangle grows by one.
    ''' </summary>
    Private Sub triangle29_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_1.MouseUpEvent
        ' Button value 2 is the right button here. The piece is hidden and triangle29_2 is shown
        ' and raised in its place. No placement check runs and no flag is touched on this path.
        If e.button = 2 Then
            triangle29_1.Visible = False
            triangle29_2.Visible = True
            triangle29_2.BringToFront()
            Exit Sub
        End If
        ' Button 1 only clears _mouseDown to end the drag. The placement checks below run for any
        ' button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'on remet a zéro 
        trg1 = 0
        ' All nine flags are cleared on every release, so a drop never inherits neighbours found
        ' by an earlier drop. trgN records that case N snapped, and trdN and trhN record that its
        ' side and top neighbours matched. Only the calculation block of the case that snapped
        ' reads them.
        trd1 = 0 'apres verification on n enleve pas le chiffre ajouter à droite
        trh1 = 0 'apres verification on n enleve pas le chiffre ajouter au dessus

        trg2 = 0
        trd2 = 0 'apres verification on n enleve pas le chiffre ajouter à droite
        trh2 = 0 'apres verification on n enleve pas le chiffre ajouter au dessus

        trg3 = 0
        trd3 = 0 'apres verification on n enleve pas le chiffre ajouter à droite
        trh3 = 0 'apres verification on n enleve pas le chiffre ajouter au dessus

        ' These are the three fixed values of this piece and are reassigned on each release.
        ' chiffre1g is paired with a neighbour's d value, chiffre1d with a neighbour's g value,
        ' and chiffre1b with an h value, when the calculseul rows are filled.
        chiffre1g = 7 'le chiffre du dessus n est pas enlever et correspond au alvatra
        chiffre1d = 3 'le chiffre est ajouter à sa droite 
        chiffre1b = 3

        'travaille sur le triangle de gauche 1 er cas trg=0 ajout dans la case de droite sans deplacement
        For a = 1 To 61 Step 1 'permet de balayer les 61 lignes
            ' Together with the outer loop, this builds 61 × 3 = 183 names, triangle1_2 through
            ' triangle61_6, using only the even suffixes 2, 4 and 6. Slots with odd suffixes are
            ' only looked at in the occupied-position check further down.
            For b = 2 To 6 Step 2 'là on balaye le chiffre de gauche
                ' For a = 12 and b = 4 this gives "triangle12_4".
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is matched by a full pass over Panel1.Controls. Only the
                ' control whose Name equals it exactly is examined, and a name with no control in
                ' the panel is skipped without error.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A slot counts only when it is disabled and its Top is less than
                        ' socle1.Top minus one triangle height. For example, with socle1.Top = 500
                        ' and a height of 53, only slots with Top below 447 qualify. The neighbour
                        ' scans further down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'on verifie si la case est libre et que son chiffre est enable
                            ' "triangle" is 8 characters long, so Mid from position 9 keeps only
                            ' the numeric suffix. A length of 12 simply takes whatever remains.
                            ' "triangle12_4" gives "coul12_4d", naming the right-hand (d) edge of
                            ' that slot.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'on regarde la couleur du triangle posé sur une case coul2_2d
                            ' couleur1 must be assigned before this call, because the test below
                            ' reads couleur right after it returns.
                            couleur_triangle()
                            'este ce que le triangle est au dessus et proche d'une case
                            If triangle29_1.Top - ctrl.Top <= 10 And triangle29_1.Top - ctrl.Top >= -10 And triangle29_1.Left - (ctrl.Left + 30) <= 10 And triangle29_1.Left - (ctrl.Left + 30) >= -10 Then 'on verifie si le triangle est au dessus d'une case
                                ' The enclosing test allows ±10 px around the point (ctrl.Left +
                                ' 30, ctrl.Top). With ctrl at Left 100 and Top 200, a piece at
                                ' Left 125 and Top 205 passes (−5 and +5), while one at Left 141
                                ' fails (+11). Inside that window the slot's d edge must read 2 or
                                ' 4.
                                If couleur = 2 Or couleur = 4 Then 'on verifie si ajouté
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same d edge that was just checked.
                                    ' chiffred is read only after chiffrage() has run with it and
                                    ' is kept as chiffre2d for row 1 of the calculation.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly 30 px to the right of the slot at
                                    ' the same Top. The neighbour and occupied-position checks
                                    ' below use exact equality, so they depend on this exact
                                    ' snapped position.
                                    triangle29_1.Top = ctrl.Top
                                    triangle29_1.Left = ctrl.Left + 30
                                    ' Once disabled, this piece passes the Enabled = False tests
                                    ' that every scan applies, so later drops of other pieces can
                                    ' treat it as a placed neighbour. The scan is not stopped
                                    ' here, so any later slot whose window still contains the
                                    ' snapped position is also processed.
                                    triangle29_1.Enabled = False 'on mets le chiffre du triangle ajouter à la case
                                    trg1 = 1
                                Else
                                    ' A slot inside the window but with the wrong colour ends the
                                    ' whole method at once. The piece goes home, the left and
                                    ' above cases are never tried, and compteurtriangle is not
                                    ' changed.
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'travaille sur le triangle de droite 1er trd=1
        If trg1 = 1 Then
            ' This runs only after a snap in case 1. It looks for a placed piece exactly 30 px
            ' further right on the same row, with no tolerance, and reads that piece's g edge,
            ' which faces this piece's d edge.
            For c = 1 To 61 Step 1 'gauche
                For d = 2 To 6 Step 2 'droite
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The test is exact: with the piece snapped at Left 130, only a
                                ' control at Left 160 with the same Top matches.
                                If triangle29_1.Left + 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 on the neighbour's g edge is accepted. Its
                                    ' value becomes chiffre3g and is paired with chiffre1d in row
                                    ' 2.
                                    If couleur = 3 Or couleur = 4 Then 'on verifie si ajoute
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1 'on n enleve pas le chiffre ajoute à droite car le resultat va au dessus
                                    Else
                                        ' A mismatched neighbour undoes the snap. The piece goes
                                        ' home and is enabled again, so it no longer counts as
                                        ' placed. Exiting here also skips the calculation window
                                        ' and the counter.
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        triangle29_1.Enabled = True
                                        Exit Sub 'on remet le triangle à sa place car on ne peut pas poser ici
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'travaille sur le triangle du haut du 1er trg=1 et trh=1
        If trg1 = 1 Then
            ' This looks for a placed piece whose Top is exactly 53 px greater and whose Left is
            ' the same, and reads its h edge. The result goes into chiffre4h for row 3.
            For f = 1 To 61 Step 1 'gauche
                For g = 2 To 6 Step 2 'droite
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle29_1.Top + 53 = ctrl3.Top And triangle29_1.Left = ctrl3.Left Then
                                    ' Colour 1 or 4 on the h edge is accepted. Any other value
                                    ' sends the piece home, enables it again and exits.
                                    If couleur = 1 Or couleur = 4 Then 'on verifie si ajoute
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1 'on n enleve pas le chiffre ajoute à droite car le resultat va au dessus
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        triangle29_1.Enabled = True
                                        Exit Sub 'on remet le triangle à sa place car on ne peut pas poser ici
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'condition arret
        For h = 1 To 61 Step 1 'gauche
            ' This check uses the odd suffixes 1, 3 and 5, so it covers pieces named like
            ' triangle29_1 rather than the even-suffix slots. It refuses the drop when another
            ' disabled piece already sits at exactly this position.
            For i = 1 To 5 Step 2 'droite
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The Name check is needed because triangle29_1 is itself in the
                            ' scanned name range. Once disabled and snapped, it would otherwise
                            ' match its own position and always be refused.
                            If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                ' This check runs after the flags are set but before the
                                ' calculation window is created, so a refused drop never opens a
                                ' calculseul window or increments the counter.
                                triangle29_1.Enabled = True
                                triangle29_1.Top = triangle29_2.Top
                                triangle29_1.Left = triangle29_2.Left
                                triangle29_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If 'on arrete de tester si la case n est plus libre
                Next
            Next
        Next

        'Ajout du calcul et le resultat
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each successful drop. Nothing
            ' here keeps or closes earlier instances.
            Dim calcul10 As New calculseul
            calcul10.Show()
            ' Row 1 pairs the slot's d value with this piece's g value. Operation 1 writes them in
            ' that order with "+", 2 writes the larger first with "-", 3 picks a random order with
            ' "x", and 4 writes the larger first with ":". Any other operation value leaves row 1
            ' untouched.
            If operation = 1 Then
                calcul10.chiffre1.Text = chiffre2d
                calcul10.chiffre2.Text = chiffre1g
                calcul10.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger first: for example, chiffre2d = 4 against chiffre1g = 7 gives 7 then 4 in
                ' the window. On a tie the Else branch runs and chiffre1g comes first.
                If chiffre2d > chiffre1g Then
                    calcul10.chiffre1.Text = chiffre2d
                    calcul10.chiffre2.Text = chiffre1g
                Else
                    calcul10.chiffre1.Text = chiffre1g
                    calcul10.chiffre2.Text = chiffre2d
                End If
                calcul10.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds Rnd from the system timer. 2 * Rnd() lies in [0, 2), adding 1
                ' gives [1, 3), and Int yields only 1 or 2, giving each order a 50% chance.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul10.chiffre1.Text = chiffre2d
                    calcul10.chiffre2.Text = chiffre1g
                Else
                    calcul10.chiffre1.Text = chiffre1g
                    calcul10.chiffre2.Text = chiffre2d
                End If
                calcul10.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. The values are not
                ' checked for divisibility here.
                If chiffre2d > chiffre1g Then
                    calcul10.chiffre1.Text = chiffre2d
                    calcul10.chiffre2.Text = chiffre1g
                Else
                    calcul10.chiffre1.Text = chiffre1g
                    calcul10.chiffre2.Text = chiffre2d
                End If
                calcul10.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g value (chiffre3g) with this piece's d value (chiffre1d), using the
            ' same four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul10.chiffre3.Text = chiffre3g
                    calcul10.chiffre4.Text = chiffre1d
                    calcul10.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul10.chiffre3.Text = chiffre3g
                        calcul10.chiffre4.Text = chiffre1d
                    Else
                        calcul10.chiffre3.Text = chiffre1d
                        calcul10.chiffre4.Text = chiffre3g
                    End If
                    calcul10.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul10.chiffre3.Text = chiffre3g
                        calcul10.chiffre4.Text = chiffre1d
                    Else
                        calcul10.chiffre3.Text = chiffre1d
                        calcul10.chiffre4.Text = chiffre3g
                    End If
                    calcul10.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul10.chiffre3.Text = chiffre3g
                        calcul10.chiffre4.Text = chiffre1d
                    Else
                        calcul10.chiffre3.Text = chiffre1d
                        calcul10.chiffre4.Text = chiffre3g
                    End If
                    calcul10.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the piece 53 px below matched. It pairs chiffre4h with
            ' chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul10.chiffre5.Text = chiffre4h
                    calcul10.chiffre6.Text = chiffre1b
                    calcul10.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul10.chiffre5.Text = chiffre4h
                        calcul10.chiffre6.Text = chiffre1b
                    Else
                        calcul10.chiffre5.Text = chiffre1b
                        calcul10.chiffre6.Text = chiffre4h
                    End If
                    calcul10.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul10.chiffre5.Text = chiffre4h
                        calcul10.chiffre6.Text = chiffre1b
                    Else
                        calcul10.chiffre5.Text = chiffre1b
                        calcul10.chiffre6.Text = chiffre4h
                    End If
                    calcul10.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul10.chiffre5.Text = chiffre4h
                        calcul10.chiffre6.Text = chiffre1b
                    Else
                        calcul10.chiffre5.Text = chiffre1b
                        calcul10.chiffre6.Text = chiffre4h
                    End If
                    calcul10.signe3.Text = ":"
                End If
            End If
            ' Rows without a matched neighbour get "/" in both operands and the result, and that
            ' result field is disabled so it cannot take an answer.
            If trd1 = 0 Then
                calcul10.chiffre3.Text = "/"
                calcul10.chiffre4.Text = "/"
                calcul10.resultat2.Text = "/"
                calcul10.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul10.chiffre5.Text = "/"
                calcul10.chiffre6.Text = "/"
                calcul10.resultat3.Text = "/"
                calcul10.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when both extra rows are missing, which
            ' leaves row 1 alone.
            If trd1 = 0 And trh1 = 0 Then
                calcul10.total.Text = "/"
                calcul10.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of each filled row gets nombrechiffre
            ' followed by " x" in its m field. m1 and m2 are always set, and m3–m6 only for the
            ' rows that matched.
            If chiffremultiple = 1 Then
                calcul10.m1.Text = (nombrechiffre) & " x"
                calcul10.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul10.m3.Text = (nombrechiffre) & " x"
                    calcul10.m4.Text = (nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calcul10.m5.Text = (nombrechiffre) & " x"
                    calcul10.m6.Text = (nombrechiffre) & " x"
                End If
            End If
        End If

        'travaille sur le triangle de gauche 2eme cas trg=1 ajout dans la case de droite et deplacement à gauche
        If trg1 = 0 Then
            ' Case 2 runs only when case 1 did not snap. It mirrors case 1 with the piece to the
            ' left of the slot: the window is centred on ctrl.Left − 30, and the slot's g edge is
            ' read instead of d.
            For a = 1 To 61 Step 1 'permet de balayer les 61 lignes
                For b = 2 To 6 Step 2 'là on balaye le chiffre de gauche
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'on verifie si la case est libre
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'on regarde la couleur du triangle posé sur une case coul2_2d
                                couleur_triangle()
                                'este ce que le triangle est au dessus et proche d'une case
                                If triangle29_1.Top - ctrl.Top <= 10 And triangle29_1.Top - ctrl.Top >= -10 And triangle29_1.Left - (ctrl.Left - 30) <= 10 And triangle29_1.Left - (ctrl.Left - 30) >= -10 Then 'on verifie si le triangle est au dessus d'une case
                                    ' The enclosing test checks that Left is within ±10 of
                                    ' ctrl.Left − 30 and Top within ±10 of ctrl.Top. For a slot at
                                    ' Left 100, the target is Left 70, so positions 60 to 80
                                    ' qualify. Colour 3 or 4 on the g edge is accepted.
                                    If couleur = 3 Or couleur = 4 Then 'on verifie si ajouté
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_1.Top = ctrl.Top
                                        ' The snap puts the piece's d edge against the slot's g
                                        ' edge, and chiffre2g is paired with chiffre1d in row 1.
                                        triangle29_1.Left = ctrl.Left - 30
                                        triangle29_1.Enabled = False 'on mets le chiffre du triangle ajouter à la case
                                        trg2 = 1
                                        ' gauche is set only by this case and is not reset
                                        ' anywhere in this method, so it stays 1 after a left-side
                                        ' snap.
                                        gauche = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'travaille sur le triangle de droite 2eme trd=1
            If trg2 = 1 Then
                ' After a case-2 snap, the side neighbour is searched exactly 30 px further left.
                ' Its d edge faces this piece's g edge, so it must read 2 or 4 and is stored in
                ' chiffre3d.
                For c = 1 To 61 Step 1 'gauche
                    For d = 2 To 6 Step 2 'droite
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_1.Left - 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'on verifie si ajoute
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub 'on remet le triangle à sa place car on ne peut pas poser ici
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'travaille sur le triangle du haut du 2er trg=1
            If trg2 = 1 Then
                ' The check below the piece is the same as in case 1: same Left, Top exactly 53 px
                ' greater, h colour 1 or 4, and the value goes into chiffre4h.
                For f = 1 To 61 Step 1 'gauche
                    For g = 2 To 6 Step 2 'droite
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle29_1.Top + 53 = ctrl3.Top And triangle29_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then 'on verifie si ajoute
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1 'on n enleve pas le chiffre ajoute à droite car le resultat va au dessus
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub 'on remet le triangle à sa place car on ne peut pas poser ici
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'condition arret
            For h = 1 To 61 Step 1 'gauche
                ' This is the same occupied-position refusal as in case 1, applied to the case-2
                ' snapped position before any window opens.
                For i = 1 To 5 Step 2 'droite
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                    triangle29_1.Enabled = True
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    triangle29_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If 'on arrete de tester si la case n est plus libre
                    Next
                Next
            Next

            'Ajout du calcul et le resultat
            If trg2 = 1 Then
                ' Case 2 rows pair chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g in
                ' row 2, and chiffre4h with chiffre1b in row 3. The operation rules are the same
                ' as in case 1.
                Dim calcul10 As New calculseul
                calcul10.Show()
                If operation = 1 Then
                    calcul10.chiffre1.Text = chiffre2g
                    calcul10.chiffre2.Text = chiffre1d
                    calcul10.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul10.chiffre1.Text = chiffre2g
                        calcul10.chiffre2.Text = chiffre1d
                    Else
                        calcul10.chiffre1.Text = chiffre1d
                        calcul10.chiffre2.Text = chiffre2g
                    End If
                    calcul10.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul10.chiffre1.Text = chiffre2g
                        calcul10.chiffre2.Text = chiffre1d
                    Else
                        calcul10.chiffre1.Text = chiffre1d
                        calcul10.chiffre2.Text = chiffre2g
                    End If
                    calcul10.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul10.chiffre1.Text = chiffre2g
                        calcul10.chiffre2.Text = chiffre1d
                    Else
                        calcul10.chiffre1.Text = chiffre1d
                        calcul10.chiffre2.Text = chiffre2g
                    End If
                    calcul10.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul10.chiffre3.Text = chiffre3d
                        calcul10.chiffre4.Text = chiffre1g
                        calcul10.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul10.chiffre3.Text = chiffre3d
                            calcul10.chiffre4.Text = chiffre1g
                        Else
                            calcul10.chiffre3.Text = chiffre1g
                            calcul10.chiffre4.Text = chiffre3d
                        End If
                        calcul10.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul10.chiffre3.Text = chiffre3d
                            calcul10.chiffre4.Text = chiffre1g
                        Else
                            calcul10.chiffre3.Text = chiffre1g
                            calcul10.chiffre4.Text = chiffre3d
                        End If
                        calcul10.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul10.chiffre3.Text = chiffre3d
                            calcul10.chiffre4.Text = chiffre1g
                        Else
                            calcul10.chiffre3.Text = chiffre1g
                            calcul10.chiffre4.Text = chiffre3d
                        End If
                        calcul10.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul10.chiffre5.Text = chiffre4h
                        calcul10.chiffre6.Text = chiffre1b
                        calcul10.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul10.chiffre5.Text = chiffre4h
                            calcul10.chiffre6.Text = chiffre1b
                        Else
                            calcul10.chiffre5.Text = chiffre1b
                            calcul10.chiffre6.Text = chiffre4h
                        End If
                        calcul10.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul10.chiffre5.Text = chiffre4h
                            calcul10.chiffre6.Text = chiffre1b
                        Else
                            calcul10.chiffre5.Text = chiffre1b
                            calcul10.chiffre6.Text = chiffre4h
                        End If
                        calcul10.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul10.chiffre5.Text = chiffre4h
                            calcul10.chiffre6.Text = chiffre1b
                        Else
                            calcul10.chiffre5.Text = chiffre1b
                            calcul10.chiffre6.Text = chiffre4h
                        End If
                        calcul10.signe3.Text = ":"
                    End If
                End If
                ' These placeholders follow the same rules as in case 1, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul10.chiffre3.Text = "/"
                    calcul10.chiffre4.Text = "/"
                    calcul10.resultat2.Text = "/"
                    calcul10.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul10.chiffre5.Text = "/"
                    calcul10.chiffre6.Text = "/"
                    calcul10.resultat3.Text = "/"
                    calcul10.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul10.total.Text = "/"
                    calcul10.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul10.m1.Text = (nombrechiffre) & " x"
                    calcul10.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calcul10.m3.Text = (nombrechiffre) & " x"
                        calcul10.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calcul10.m5.Text = (nombrechiffre) & " x"
                        calcul10.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        'travaille sur le triangle du haut 1er cas trg=0 et trd=0
        If trg1 = 0 And trg2 = 0 Then
            ' Case 3 runs only when neither side case snapped. The piece is tried above a slot:
            ' the slot's h edge is read, and the window is centred 53 px above the slot's Top.
            For a = 1 To 61 Step 1 'permet de balayer les 61 lignes
                For b = 2 To 6 Step 2 'là on balaye le chiffre de gauche
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'on verifie si la case est libre
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'on regarde la couleur du triangle posé sur une case coul2_2d
                                couleur_triangle()
                                'este ce que le triangle est au dessus et proche d'une case
                                If triangle29_1.Top - ctrl.Top + 53 <= 10 And triangle29_1.Top - ctrl.Top + 53 >= -10 And triangle29_1.Left - ctrl.Left <= 10 And triangle29_1.Left - ctrl.Left >= -10 Then 'on verifie si le triangle est au dessus d'une case
                                    ' The enclosing test rewrites Top − ctrl.Top + 53 within ±10,
                                    ' which means Top within ±10 of ctrl.Top − 53. For a slot at
                                    ' Top 300, a piece at Top 240 to 260 with Left within ±10 of
                                    ' the slot qualifies. Colour 1 or 4 on the h edge is accepted.
                                    If couleur = 1 Or couleur = 4 Then 'on verifie si ajouté
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snapped piece sits exactly 53 px above the slot with
                                        ' the same Left. chiffre2h is paired with chiffre1b in row
                                        ' 1.
                                        triangle29_1.Top = ctrl.Top - 53
                                        triangle29_1.Left = ctrl.Left
                                        triangle29_1.Enabled = False 'on mets le chiffre du triangle ajouter à la case
                                        trg3 = 1
                                    Else
                                        triangle29_1.Top = triangle29_2.Top
                                        triangle29_1.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'travaille sur le triangle de droite 1er trd=1
            If trg3 = 1 Then
                ' After a case-3 snap, a piece exactly 30 px to the left on the same row is
                ' checked on its d edge, and its value goes into chiffre3d.
                For c = 1 To 61 Step 1 'gauche
                    For d = 2 To 6 Step 2 'droite
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_1.Left - 30 = ctrl2.Left And triangle29_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'on verifie si ajoute
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub 'on remet le triangle à sa place car on ne peut pas poser ici
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'travaille sur le triangle de gauche du 1er trg=1
            If trg3 = 1 Then
                ' A piece exactly 30 px to the right on the same row is checked on its g edge. A
                ' match also sets trd3, so either side can fill row 2.
                For f = 1 To 61 Step 1 'gauche
                    For g = 2 To 6 Step 2 'droite
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle29_1.Left + 30 = ctrl3.Left And triangle29_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'on verifie si ajoute
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_1.Top = triangle29_2.Top
                                            triangle29_1.Left = triangle29_2.Left
                                            triangle29_1.Enabled = True
                                            Exit Sub 'on remet le triangle à sa place car on ne peut pas poser ici
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'condition arret
            For h = 1 To 61 Step 1 'gauche
                ' This is the same occupied-position refusal, applied to the case-3 snapped
                ' position.
                For i = 1 To 5 Step 2 'droite
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_1.Top = ctrl4.Top And triangle29_1.Left = ctrl4.Left And ctrl4.Name <> "triangle29_1" Then
                                    triangle29_1.Enabled = True
                                    triangle29_1.Top = triangle29_2.Top
                                    triangle29_1.Left = triangle29_2.Left
                                    triangle29_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If 'on arrete de tester si la case n est plus libre
                    Next
                Next
            Next

            'Ajout du calcul et le resultat
            If trg3 = 1 Then
                ' Row 1 pairs the slot's h value (chiffre2h) with this piece's chiffre1b, using
                ' the same four operation rules.
                Dim calcul10 As New calculseul
                calcul10.Show()
                If operation = 1 Then
                    calcul10.chiffre1.Text = chiffre2h
                    calcul10.chiffre2.Text = chiffre1b
                    calcul10.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul10.chiffre1.Text = chiffre2h
                        calcul10.chiffre2.Text = chiffre1b
                    Else
                        calcul10.chiffre1.Text = chiffre1b
                        calcul10.chiffre2.Text = chiffre2h
                    End If
                    calcul10.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul10.chiffre1.Text = chiffre2h
                        calcul10.chiffre2.Text = chiffre1b
                    Else
                        calcul10.chiffre1.Text = chiffre1b
                        calcul10.chiffre2.Text = chiffre2h
                    End If
                    calcul10.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul10.chiffre1.Text = chiffre2h
                        calcul10.chiffre2.Text = chiffre1b
                    Else
                        calcul10.chiffre1.Text = chiffre1b
                        calcul10.chiffre2.Text = chiffre2h
                    End If
                    calcul10.signe1.Text = ":"
                End If

                ' When trd3 is 1, row 2 is built from chiffre3d and chiffre1g, whichever side
                ' neighbour set the flag.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul10.chiffre3.Text = chiffre3d
                        calcul10.chiffre4.Text = chiffre1g
                        calcul10.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul10.chiffre3.Text = chiffre3d
                            calcul10.chiffre4.Text = chiffre1g
                        Else
                            calcul10.chiffre3.Text = chiffre1g
                            calcul10.chiffre4.Text = chiffre3d
                        End If
                        calcul10.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul10.chiffre3.Text = chiffre3d
                            calcul10.chiffre4.Text = chiffre1g
                        Else
                            calcul10.chiffre3.Text = chiffre1g
                            calcul10.chiffre4.Text = chiffre3d
                        End If
                        calcul10.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul10.chiffre3.Text = chiffre3d
                            calcul10.chiffre4.Text = chiffre1g
                        Else
                            calcul10.chiffre3.Text = chiffre1g
                            calcul10.chiffre4.Text = chiffre3d
                        End If
                        calcul10.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when trh3 is 1. It pairs chiffre4h with chiffre1b under the
                ' same rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul10.chiffre5.Text = chiffre4h
                        calcul10.chiffre6.Text = chiffre1b
                        calcul10.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul10.chiffre5.Text = chiffre4h
                            calcul10.chiffre6.Text = chiffre1b
                        Else
                            calcul10.chiffre5.Text = chiffre1b
                            calcul10.chiffre6.Text = chiffre4h
                        End If
                        calcul10.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul10.chiffre5.Text = chiffre4h
                            calcul10.chiffre6.Text = chiffre1b
                        Else
                            calcul10.chiffre5.Text = chiffre1b
                            calcul10.chiffre6.Text = chiffre4h
                        End If
                        calcul10.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul10.chiffre5.Text = chiffre4h
                            calcul10.chiffre6.Text = chiffre1b
                        Else
                            calcul10.chiffre5.Text = chiffre1b
                            calcul10.chiffre6.Text = chiffre4h
                        End If
                        calcul10.signe3.Text = ":"
                    End If
                End If
                ' These placeholders follow the same rules as the other cases, driven by trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calcul10.chiffre3.Text = "/"
                    calcul10.chiffre4.Text = "/"
                    calcul10.resultat2.Text = "/"
                    calcul10.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul10.chiffre5.Text = "/"
                    calcul10.chiffre6.Text = "/"
                    calcul10.resultat3.Text = "/"
                    calcul10.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul10.total.Text = "/"
                    calcul10.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul10.m1.Text = (nombrechiffre) & " x"
                    calcul10.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calcul10.m3.Text = (nombrechiffre) & " x"
                        calcul10.m4.Text = (nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calcul10.m5.Text = (nombrechiffre) & " x"
                        calcul10.m6.Text = (nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' At most one trg flag can be 1, because each later case runs only when the earlier ones
        ' did not snap. compteurtriangle therefore grows by exactly one per accepted drop and is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no case snapped, the piece is sent back to triangle29_2's position. Enabled is not
        ' touched here, because no snap happened on this path to disable the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            'on remet le triangle à sa place car on ne peut pas poser ici
            triangle29_1.Top = triangle29_2.Top
            triangle29_1.Left = triangle29_2.Left
        End If
    End Sub
End Class
