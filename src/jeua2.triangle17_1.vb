' Handles the release of triangle17_1 on Panel1. A left release tries to lock it next to a
' triangle already locked in place, and on success opens a calculseul window with one to three
' operand pairs. Three placements are tried in a fixed order: to the right of an anchor, then to
' its left, then above it. Each later placement runs only when the earlier ones found no anchor,
' and every rejection sends triangle17_1 back to triangle17_2's Top and Left. Enabled = False
' marks a locked triangle, both on this control and on the ones it looks for. Form fields carry
' the state: a name is put in couleur1 or chiffre before couleur_triangle or chiffrage is called,
' then couleur and chiffred, chiffreg or chiffreh are read, while operation, chiffremultiple and
' nombrechiffre decide how the window is filled.
Imports AxTransPicture.__TransPictureCtl_MouseDownEvent
Imports AxTransPicture.__TransPictureCtl_MouseUpEvent
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any release other than button value 2 falls through to the placement tests. Only value 1
    ''' clears _mouseDown, so another button runs the tests with _mouseDown unchanged.
    ''' </summary>
    Private Sub triangle17_1_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_1.MouseUpEvent
        'à la fin d'un mouvement de triangle17
        'lancer de calcul testeur
        If e.button = 2 Then 'si bouton droit
            ' A right release swaps which of the two controls is shown, and the snap tests below do
            ' not run. triangle17_2's Top and Left are also the spot every rejected drop returns to.
            triangle17_1.Visible = False
            triangle17_2.Visible = True
            triangle17_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then _mouseDown = False
        ' The nine flags must start at 0 on every call. The later branches and the result filling
        ' test them: trg1, trg2 and trg3 mark an anchor found for the first, second and third
        ' placement, and the trd and trh flags of the same number mark the extra neighbours found
        ' around it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this triangle's own operand values and do not depend on where it is dropped.
        ' chiffre1g pairs with a value read through a neighbour's "d" colour, chiffre1d with one
        ' read through "g", and chiffre1b with one read through "h".
        chiffre1g = 4
        chiffre1d = 5
        chiffre1b = 2

        'lancement du test au niveau du bras gauche de la machine
        For a = 1 To 61 Step 1
            ' Only even suffixes (_2, _4, _6) of triangles 1 to 61 can be anchors. Each name is
            ' rebuilt and Panel1's controls are searched for it, so a control outside Panel1, or
            ' with any other name, is never considered.
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString & "_" + b.ToString
                For Each ctrl In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                    If ctrl.Name = triangle Then
                        'lancement conversion bras gauche
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Only locked anchors qualify, and only those whose Top is above
                            ' socle1.Top minus one triangle height. Mid from character 9 drops the
                            ' eight letters of "triangle", so triangle12_4 gives coul12_4d. The
                            ' "d" variant is the colour tested for a drop to the anchor's right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 px either way of the spot 30 px right
                            ' of the anchor. With the anchor at Left 100 and Top 200, any Left
                            ' from 120 to 140 with a Top from 190 to 210 passes.
                            If triangle17_1.Top - ctrl.Top <= 10 And triangle17_1.Top - ctrl.Top >= -10 And triangle17_1.Left - (ctrl.Left + 30) <= 10 And triangle17_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Code 4 is accepted by every side test in this handler; here 2 is
                                ' also accepted. Any other code rejects the drop at once, without
                                ' trying the anchors still left in the loops.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage gets the same coul name, and the value it leaves
                                    ' in chiffred becomes chiffre2d, the first pair's operand.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because the neighbour
                                    ' tests below use exact pixel equality, not the 10 px
                                    ' tolerance.
                                    triangle17_1.Top = ctrl.Top
                                    triangle17_1.Left = ctrl.Left + 30
                                    ' Locking uses the same marker the scans look for on other
                                    ' triangles, so after this triangle17_1 can itself serve as an
                                    ' anchor or neighbour for later drops.
                                    triangle17_1.Enabled = False

                                    trg1 = 1
                                Else
                                    ' A rejected colour restores the position and ends the
                                    ' handler, so neither the counter nor a result window changes.
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        'lancement du test au niveau du bras droit de la machine
        If trg1 = 1 Then
            ' This runs only after an anchor was found. It looks for a locked even-suffix triangle
            ' exactly 30 px to the right at the same Top, and unlike the anchor test it has no
            ' socle1 height limit.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                        If ctrl2.Name = triangle2 Then
                            'lancement conversion bras droit
                            If ctrl2.Enabled = False Then
                                ' This neighbour is read through its "g" colour, the opposite side
                                ' from the anchor's "d".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works because triangle17_1 was just snapped. For
                                ' example, at Left 130 a neighbour at Left 160 with the same Top
                                ' qualifies.
                                If triangle17_1.Left + 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then

                                    ' Code 3 or 4 lets the neighbour's value join as chiffre3g,
                                    ' the second pair's operand.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        chiffre3g = chiffreg

                                        ' trd1 makes the result window fill the second pair and
                                        ' keep resultat2 enabled.
                                        trd1 = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        ' Enabled must be restored here because the anchor test
                                        ' disabled the control before this check, unlike the
                                        ' anchor rejection.
                                        triangle17_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'lancement du test au niveau du bras du haut de la machine
        If trg1 = 1 Then
            ' The top check looks for a locked triangle 53 px lower than triangle17_1 at the same
            ' Left. For example, Top 150 needs a neighbour at Top 203.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                        If ctrl3.Name = triangle3 Then
                            'lancement conversion bras haut
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle17_1.Top + 53 = ctrl3.Top And triangle17_1.Left = ctrl3.Left Then

                                    ' Code 1 or 4 is accepted, and the neighbour's value becomes
                                    ' chiffre4h for the third pair.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        triangle17_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This occupancy check runs whether or not an anchor was found. Any locked odd-suffix
        ' triangle (_1, _3, _5) at exactly triangle17_1's Top and Left means the spot is taken,
        ' and the drop is undone even after the neighbour checks matched.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                    If ctrl4.Name = triangle4 Then
                        'vérifier si le plus proche triangle est bien déplacé
                        If ctrl4.Enabled = False Then
                            ' Excluding triangle17_1 by name matters: after a snap it is itself
                            ' locked at this exact spot and would otherwise reject every drop.
                            If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                triangle17_1.Enabled = True
                                triangle17_1.Top = triangle17_2.Top
                                triangle17_1.Left = triangle17_2.Left

                                triangle17_1.Enabled = True
                                ' Leaving here skips the result window and the counter, even when
                                ' trg1 is already 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'en foncion des couleurs si les encliquettés sont bien placés apparition des calculs
        If trg1 = 1 Then
            'lancement de l'interface calcul seul
            Dim rés As New calculseul
            ' A new calculseul window is created and shown on each accepted drop, and its fields
            ' are set after it is shown.
            rés.Show()

            'remplir le bandeau
            If operation = 1 Then 'addition
                ' Addition keeps a fixed order, with the anchor's value first and this triangle's
                ' chiffre1g second.
                rés.chiffre1.Text = chiffre2d
                rés.chiffre2.Text = chiffre1g
                rés.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
                ' Subtraction puts the larger value first. With chiffre2d at 7 the band reads 7 -
                ' 4, and with 3 it reads 4 - 3; a tie takes the else branch.
                If chiffre2d > chiffre1g Then
                    rés.chiffre1.Text = chiffre2d
                    rés.chiffre2.Text = chiffre1g
                Else
                    rés.chiffre1.Text = chiffre1g
                    rés.chiffre2.Text = chiffre2d
                End If
                rés.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and picks which
                ' factor is written first. Randomize reseeds from the system timer before each
                ' draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    rés.chiffre1.Text = chiffre2d
                    rés.chiffre2.Text = chiffre1g
                Else
                    rés.chiffre1.Text = chiffre1g
                    rés.chiffre2.Text = chiffre2d
                End If
                rés.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                ' Division uses the same larger-first rule as subtraction. With chiffre2d at 8 the
                ' band reads 8 : 4.
                If chiffre2d > chiffre1g Then
                    rés.chiffre1.Text = chiffre2d
                    rés.chiffre2.Text = chiffre1g
                Else
                    rés.chiffre1.Text = chiffre1g
                    rés.chiffre2.Text = chiffre2d
                End If
                rés.signe1.Text = ":"
            End If
            ' The second pair is filled only when the right-hand neighbour matched. It sets
            ' chiffre3g against chiffre1d (5) with the same ordering rules, for example 9 - 5 or 5
            ' - 3.
            If trd1 = 1 Then
                If operation = 1 Then 'addition
                    rés.chiffre3.Text = chiffre3g
                    rés.chiffre4.Text = chiffre1d
                    rés.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then
                        rés.chiffre3.Text = chiffre3g
                        rés.chiffre4.Text = chiffre1d
                    Else
                        rés.chiffre3.Text = chiffre1d
                        rés.chiffre4.Text = chiffre3g
                    End If
                    rés.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        rés.chiffre3.Text = chiffre3g
                        rés.chiffre4.Text = chiffre1d
                    Else
                        rés.chiffre3.Text = chiffre1d
                        rés.chiffre4.Text = chiffre3g
                    End If
                    rés.signe2.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        rés.chiffre3.Text = chiffre3g
                        rés.chiffre4.Text = chiffre1d
                    Else
                        rés.chiffre3.Text = chiffre1d
                        rés.chiffre4.Text = chiffre3g
                    End If
                    rés.signe2.Text = ":"
                End If
            End If
            ' The third pair is filled only when the neighbour below matched. It sets chiffre4h
            ' against chiffre1b (2), for example 6 - 2 or 2 x 6.
            If trh1 = 1 Then
                If operation = 1 Then 'addition
                    rés.chiffre5.Text = chiffre4h
                    rés.chiffre6.Text = chiffre1b
                    rés.signe3.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre4h > chiffre1b Then
                        rés.chiffre5.Text = chiffre4h
                        rés.chiffre6.Text = chiffre1b
                    Else
                        rés.chiffre5.Text = chiffre1b
                        rés.chiffre6.Text = chiffre4h
                    End If
                    rés.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        rés.chiffre5.Text = chiffre4h
                        rés.chiffre6.Text = chiffre1b
                    Else
                        rés.chiffre5.Text = chiffre1b
                        rés.chiffre6.Text = chiffre4h
                    End If
                    rés.signe3.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then
                        rés.chiffre5.Text = chiffre4h
                        rés.chiffre6.Text = chiffre1b
                    Else
                        rés.chiffre5.Text = chiffre1b
                        rés.chiffre6.Text = chiffre4h
                    End If
                    rés.signe3.Text = ":"
                End If
            End If
            ' Pairs that did not match are blanked with "/" and their result boxes disabled, so
            ' only the pairs actually formed can be answered.
            If trd1 = 0 Then
                rés.chiffre3.Text = "/"
                rés.chiffre4.Text = "/"
                rés.resultat2.Text = "/"
                rés.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                rés.chiffre5.Text = "/"
                rés.chiffre6.Text = "/"
                rés.resultat3.Text = "/"
                rés.resultat3.Enabled = False
            End If
            ' total is blanked and disabled only when the first pair is the only one shown.
            If trd1 = 0 And trh1 = 0 Then
                rés.total.Text = "/"
                rés.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a label of nombrechiffre followed
            ' by " x". With nombrechiffre 3 it reads "3 x". m1 and m2 always get it, and the
            ' others only for pairs present.
            If chiffremultiple = 1 Then
                rés.m1.Text = nombrechiffre & " x"
                rés.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    rés.m3.Text = nombrechiffre & " x"
                    rés.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    rés.m5.Text = nombrechiffre & " x"
                    rés.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'lancement du test au niveau du bras gauche de la machine
        If trg1 = 0 Then
            ' The second placement runs only when no right-side drop was accepted, and only the
            ' anchor scan is repeated. It tries triangle17_1 on the left of an anchor, read
            ' through the anchor's "g" colour.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString & "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                        If ctrl.Name = triangle Then
                            'lancement conversion bras gauche
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of the anchor, within 10 px. An
                                ' anchor at Left 100 and Top 200 accepts Left 60 to 80 with Top
                                ' 190 to 210.
                                If triangle17_1.Top - ctrl.Top <= 10 And triangle17_1.Top - ctrl.Top >= -10 And triangle17_1.Left - (ctrl.Left - 30) <= 10 And triangle17_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Code 3 or 4 accepts this side and the value is kept as
                                    ' chiffre2g. A mismatch returns the control without touching
                                    ' Enabled, as on the first anchor test.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle17_1.Top = ctrl.Top
                                        triangle17_1.Left = ctrl.Left - 30
                                        triangle17_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'lancement du test au niveau du bras droit de la machine
            If trg2 = 1 Then
                ' The side neighbour is mirrored from the first placement. It is a locked triangle
                ' exactly 30 px further left at the same Top, read through its "d" colour.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                            If ctrl2.Name = triangle2 Then
                                'lancement conversion bras droit
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle17_1.Left - 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then

                                        ' Code 2 or 4 accepted, and the value becomes chiffre3d. A
                                        ' mismatch undoes the snap and re-enables the control.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'lancement du test au niveau du bras du haut de la machine
            If trg2 = 1 Then
                ' The below-neighbour test matches the first placement's: 53 px lower, same Left,
                ' "h" colour, and it fills the same chiffre4h.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                            If ctrl3.Name = triangle3 Then
                                'lancement conversion bras haut
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle17_1.Top + 53 = ctrl3.Top And triangle17_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated for the left-side snap. It can still reject the drop
            ' after the anchor and neighbours matched.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                        If ctrl4.Name = triangle4 Then
                            'vérifier si le plus proche triangle est bien déplacé
                            If ctrl4.Enabled = False Then
                                If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                    triangle17_1.Enabled = True
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left

                                    triangle17_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'en foncion des couleurs si les encliquettés sont bien placés apparition des calculs
            If trg2 = 1 Then
                'lancement de l'interface calcul seul
                Dim rés As New calculseul
                ' Operands for this placement are chiffre2g with chiffre1d, chiffre3d with
                ' chiffre1g, and chiffre4h with chiffre1b.
                rés.Show()

                'remplir le bandeau
                If operation = 1 Then 'addition
                    rés.chiffre1.Text = chiffre2g
                    rés.chiffre2.Text = chiffre1d
                    rés.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    ' For example, chiffre2g at 2 against chiffre1d's 5 gives 5 - 2, and chiffre2g
                    ' at 8 gives 8 - 5.
                    If chiffre2g > chiffre1d Then
                        rés.chiffre1.Text = chiffre2g
                        rés.chiffre2.Text = chiffre1d
                    Else
                        rés.chiffre1.Text = chiffre1d
                        rés.chiffre2.Text = chiffre2g
                    End If
                    rés.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    ' Same 1-or-2 draw as the first placement, choosing the order of the two
                    ' factors.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        rés.chiffre1.Text = chiffre2g
                        rés.chiffre2.Text = chiffre1d
                    Else
                        rés.chiffre1.Text = chiffre1d
                        rés.chiffre2.Text = chiffre2g
                    End If
                    rés.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        rés.chiffre1.Text = chiffre2g
                        rés.chiffre2.Text = chiffre1d
                    Else
                        rés.chiffre1.Text = chiffre1d
                        rés.chiffre2.Text = chiffre2g
                    End If
                    rés.signe1.Text = ":"
                End If
                ' The second pair uses the far-left neighbour's chiffre3d against chiffre1g (4).
                If trd2 = 1 Then
                    If operation = 1 Then 'addition
                        rés.chiffre3.Text = chiffre3d
                        rés.chiffre4.Text = chiffre1g
                        rés.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            rés.chiffre3.Text = chiffre3d
                            rés.chiffre4.Text = chiffre1g
                        Else
                            rés.chiffre3.Text = chiffre1g
                            rés.chiffre4.Text = chiffre3d
                        End If
                        rés.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            rés.chiffre3.Text = chiffre3d
                            rés.chiffre4.Text = chiffre1g
                        Else
                            rés.chiffre3.Text = chiffre1g
                            rés.chiffre4.Text = chiffre3d
                        End If
                        rés.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            rés.chiffre3.Text = chiffre3d
                            rés.chiffre4.Text = chiffre1g
                        Else
                            rés.chiffre3.Text = chiffre1g
                            rés.chiffre4.Text = chiffre3d
                        End If
                        rés.signe2.Text = ":"
                    End If
                End If
                ' The third pair is the same below-neighbour pairing as in the first placement.
                If trh2 = 1 Then
                    If operation = 1 Then 'addition
                        rés.chiffre5.Text = chiffre4h
                        rés.chiffre6.Text = chiffre1b
                        rés.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            rés.chiffre5.Text = chiffre4h
                            rés.chiffre6.Text = chiffre1b
                        Else
                            rés.chiffre5.Text = chiffre1b
                            rés.chiffre6.Text = chiffre4h
                        End If
                        rés.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            rés.chiffre5.Text = chiffre4h
                            rés.chiffre6.Text = chiffre1b
                        Else
                            rés.chiffre5.Text = chiffre1b
                            rés.chiffre6.Text = chiffre4h
                        End If
                        rés.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            rés.chiffre5.Text = chiffre4h
                            rés.chiffre6.Text = chiffre1b
                        Else
                            rés.chiffre5.Text = chiffre1b
                            rés.chiffre6.Text = chiffre4h
                        End If
                        rés.signe3.Text = ":"
                    End If
                End If
                ' Blanking and disabling follow the same rules as in the first placement, driven
                ' by trd2 and trh2.
                If trd2 = 0 Then
                    rés.chiffre3.Text = "/"
                    rés.chiffre4.Text = "/"
                    rés.resultat2.Text = "/"
                    rés.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    rés.chiffre5.Text = "/"
                    rés.chiffre6.Text = "/"
                    rés.resultat3.Text = "/"
                    rés.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    rés.total.Text = "/"
                    rés.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule, gated by this placement's flags.
                If chiffremultiple = 1 Then
                    rés.m1.Text = nombrechiffre & " x"
                    rés.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        rés.m3.Text = nombrechiffre & " x"
                        rés.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        rés.m5.Text = nombrechiffre & " x"
                        rés.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'lancement du test au niveau du bras gauche de la machine
        If trg1 = 0 And trg2 = 0 Then
            ' The third placement runs only when neither side placement found an anchor. It tries
            ' triangle17_1 sitting 53 px above an anchor, read through the anchor's "h" colour.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString & "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                        If ctrl.Name = triangle Then
                            'lancement conversion bras gauche
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The target Top is the anchor's Top minus 53, within 10 px, with
                                ' the same Left within 10 px. An anchor at Top 200 accepts Top 137
                                ' to 157, and the snap then sets Top to 147.
                                If triangle17_1.Top - ctrl.Top + 53 <= 10 And triangle17_1.Top - ctrl.Top + 53 >= -10 And triangle17_1.Left - ctrl.Left <= 10 And triangle17_1.Left - ctrl.Left >= -10 Then

                                    ' Code 1 or 4 accepted, and the value is kept as chiffre2h for
                                    ' the first pair.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle17_1.Top = ctrl.Top - 53
                                        triangle17_1.Left = ctrl.Left
                                        triangle17_1.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle17_1.Top = triangle17_2.Top
                                        triangle17_1.Left = triangle17_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'lancement du test au niveau du bras droit de la machine
            If trg3 = 1 Then
                ' The first neighbour checked is a locked triangle exactly 30 px to the left at
                ' the same Top, read through its "d" colour with code 2 or 4, filling chiffre3d.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                            If ctrl2.Name = triangle2 Then
                                'lancement conversion bras droit
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle17_1.Left - 30 = ctrl2.Left And triangle17_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'lancement du test au niveau du bras du haut de la machine
            If trg3 = 1 Then
                ' This block checks a locked triangle exactly 30 px to the right at the same Top,
                ' read through its "g" colour with code 3 or 4. A match here also sets trd3.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                            If ctrl3.Name = triangle3 Then
                                'lancement conversion bras haut
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle17_1.Left + 30 = ctrl3.Left And triangle17_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle17_1.Top = triangle17_2.Top
                                            triangle17_1.Left = triangle17_2.Left
                                            triangle17_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'lancement du test au niveau du bras du bas de la machine
            For h = 1 To 61 Step 1
                ' The occupancy check for the snap above an anchor is the same as in the other
                ' placements.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls 'tester si ce triangle est sur un autre encliquetté
                        If ctrl4.Name = triangle4 Then
                            'vérifier si le plus proche triangle est bien déplacé
                            If ctrl4.Enabled = False Then
                                If triangle17_1.Top = ctrl4.Top And triangle17_1.Left = ctrl4.Left And ctrl4.Name <> "triangle17_1" Then
                                    triangle17_1.Enabled = True
                                    triangle17_1.Top = triangle17_2.Top
                                    triangle17_1.Left = triangle17_2.Left

                                    triangle17_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'en foncion des couleurs si les encliquettés sont bien placés apparition des calculs
            If trg3 = 1 Then
                'lancement de l'interface calcul seul
                Dim rés As New calculseul
                ' In this placement the first pair is chiffre2h against chiffre1b (2), and the
                ' second is chiffre3d against chiffre1g (4).
                rés.Show()

                'remplir le bandeau
                If operation = 1 Then 'addition
                    rés.chiffre1.Text = chiffre2h
                    rés.chiffre2.Text = chiffre1b
                    rés.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    ' For example, chiffre2h at 6 gives 6 - 2, and at 1 it gives 2 - 1.
                    If chiffre2h > chiffre1b Then
                        rés.chiffre1.Text = chiffre2h
                        rés.chiffre2.Text = chiffre1b
                    Else
                        rés.chiffre1.Text = chiffre1b
                        rés.chiffre2.Text = chiffre2h
                    End If
                    rés.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        rés.chiffre1.Text = chiffre2h
                        rés.chiffre2.Text = chiffre1b
                    Else
                        rés.chiffre1.Text = chiffre1b
                        rés.chiffre2.Text = chiffre2h
                    End If
                    rés.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then
                        rés.chiffre1.Text = chiffre2h
                        rés.chiffre2.Text = chiffre1b
                    Else
                        rés.chiffre1.Text = chiffre1b
                        rés.chiffre2.Text = chiffre2h
                    End If
                    rés.signe1.Text = ":"
                End If
                ' The second pair is filled when trd3 was set by either neighbour check above.
                If trd3 = 1 Then
                    If operation = 1 Then 'addition
                        rés.chiffre3.Text = chiffre3d
                        rés.chiffre4.Text = chiffre1g
                        rés.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            rés.chiffre3.Text = chiffre3d
                            rés.chiffre4.Text = chiffre1g
                        Else
                            rés.chiffre3.Text = chiffre1g
                            rés.chiffre4.Text = chiffre3d
                        End If
                        rés.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            rés.chiffre3.Text = chiffre3d
                            rés.chiffre4.Text = chiffre1g
                        Else
                            rés.chiffre3.Text = chiffre1g
                            rés.chiffre4.Text = chiffre3d
                        End If
                        rés.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            rés.chiffre3.Text = chiffre3d
                            rés.chiffre4.Text = chiffre1g
                        Else
                            rés.chiffre3.Text = chiffre1g
                            rés.chiffre4.Text = chiffre3d
                        End If
                        rés.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then 'addition
                        rés.chiffre5.Text = chiffre4h
                        rés.chiffre6.Text = chiffre1b
                        rés.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            rés.chiffre5.Text = chiffre4h
                            rés.chiffre6.Text = chiffre1b
                        Else
                            rés.chiffre5.Text = chiffre1b
                            rés.chiffre6.Text = chiffre4h
                        End If
                        rés.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            rés.chiffre5.Text = chiffre4h
                            rés.chiffre6.Text = chiffre1b
                        Else
                            rés.chiffre5.Text = chiffre1b
                            rés.chiffre6.Text = chiffre4h
                        End If
                        rés.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            rés.chiffre5.Text = chiffre4h
                            rés.chiffre6.Text = chiffre1b
                        Else
                            rés.chiffre5.Text = chiffre1b
                            rés.chiffre6.Text = chiffre4h
                        End If
                        rés.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    rés.chiffre3.Text = "/"
                    rés.chiffre4.Text = "/"
                    rés.resultat2.Text = "/"
                    rés.resultat2.Enabled = False
                End If
                ' With trh3 at 0 the third pair is blanked and resultat3 disabled.
                If trh3 = 0 Then
                    rés.chiffre5.Text = "/"
                    rés.chiffre6.Text = "/"
                    rés.resultat3.Text = "/"
                    rés.resultat3.Enabled = False
                End If
                ' total is blanked only when neither extra pair is present.
                If trd3 = 0 And trh3 = 0 Then
                    rés.total.Text = "/"
                    rés.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    rés.m1.Text = nombrechiffre & " x"
                    rés.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        rés.m3.Text = nombrechiffre & " x"
                        rés.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        rés.m5.Text = nombrechiffre & " x"
                        rés.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per accepted drop, whichever placement succeeded, and compteur
        ' shows the running count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' This is reached only when no placement found an anchor, and the drop snaps back to
        ' triangle17_2's position. Enabled is not reset because every snap in this handler sets a
        ' trg flag together with disabling, so none happened in this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_1.Top = triangle17_2.Top
            triangle17_1.Left = triangle17_2.Left
        End If
    End Sub
End Class
