' Handles a mouse release over the draggable triangle31_3 on Panel1 in one of two ways: it swaps
' the triangle for triangle31_4, or it tries to lock it next to an already placed triangle and
' build an arithmetic exercise from the touching sides. Placement tries up to three anchors in
' turn: a neighbour 30 pixels to the left, then one 30 pixels to the right, then one 53 pixels
' below. Each anchor is snapped within a 10-pixel tolerance, and further neighbours on the other
' sides are then found by exact position. Each side is checked by setting couleur1, calling
' couleur_triangle and reading couleur, and is valued by setting chiffre, calling chiffrage and
' reading chiffreg, chiffred or chiffreh. The trg, trd and trh flags of the chosen branch decide
' which rows of a new calculseul window are filled, and the arithmetic in each row depends on
' operation; a wrong colour or an overlap sends the triangle back to triangle31_2's position and
' ends the handler.
Imports System.Drawing.Printing

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle31_3. The button code decides between swapping the
    ''' triangle out and attempting a placement. A colour mismatch or an overlap ends the handler
    ''' early with Exit Sub, so the counter update at the end is reached only by drops that pass
    ''' every check.
    ''' </summary>
    Private Sub triangle31_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_3.MouseUpEvent
        'affiche la duplication ou le déplacement si on est en mode construction ou pas
        If e.button = 2 Then
            ' A button code of 2 hides this triangle and brings triangle31_4 forward in its place,
            ' then leaves before any flag is reset or any search is made.
            triangle31_3.Visible = False
            triangle31_4.Visible = True
            ' BringToFront keeps triangle31_4 above other controls that share its position on the
            ' panel.
            triangle31_4.BringToFront()
            Exit Sub

        End If

        ' redéfinie le clic
        If e.button = 1 Then
            ' Only code 1 clears _mouseDown. Any code other than 1 or 2 still falls through to the
            ' placement search and leaves the flag untouched.
            _mouseDown = False

        End If


        'remet à zéro le triangle pivot
        trg1 = 0
        ' Together with trg1 above, all nine match flags are cleared on each release so results
        ' from an earlier drop cannot leak into this one. They are not declared in this method, so
        ' the values set below remain after the handler returns.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This triangle's own side values are fixed here: chiffre1g is 8, and chiffre1d and
        ' chiffre1b are 2. Each exercise row pairs one of them with the value of the neighbouring
        ' triangle's touching side.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 2
        'recherche le triangle gauche sur la ligne du dessus

        For a = 1 To 61


            ' Candidate names are built as triangle<a>_<b>, with a from 1 to 61 and b taking the
            ' even suffixes 2, 4 and 6, which gives 183 names. Each name triggers a full scan of
            ' Panel1.Controls that compares Name.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' More than one control can pass the tests in this loop; after a match the
                ' triangle has moved, so later candidates are compared against the new position.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors; this handler itself disables
                        ' triangle31_3 once it is placed. The anchor must also sit higher than
                        ' socle1's Top minus the height of triangle1_1. The later side searches
                        ' use only the Enabled test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            'triangle trouvé donc recherche de la couleur
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Mid from position 9 drops the 8-character prefix triangle, so
                            ' triangle12_4 gives couleur1 = coul12_4d. couleur_triangle is then
                            ' called, and its result is read back from couleur.
                            couleur_triangle()

                            ' This anchor test allows a 10-pixel tolerance: the other triangle
                            ' must sit level with this one and 30 pixels to its left. For example,
                            ' ctrl at Left 200, Top 100 and this triangle at Left 236, Top 105
                            ' give offsets of 6 and 5, both within plus or minus 10. The triangle
                            ' therefore matches and is snapped to Left 230, Top 100.
                            If triangle31_3.Top - ctrl.Top <= 10 And triangle31_3.Top - ctrl.Top >= -10 And triangle31_3.Left - (ctrl.Left + 30) <= 10 And triangle31_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts couleur 1 or 4, a g side accepts 2 or 4 and an
                                ' h side accepts 3 or 4. Every search in this handler follows the
                                ' same pattern.
                                If couleur = 1 Or couleur = 4 Then
                                    'chiffrage du triangle trouvé
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is given the same name that was built for couleur1,
                                    ' chiffrage is called, and the value read from chiffred is
                                    ' kept in chiffre2d for the first exercise row.
                                    chiffrage()
                                    'sauvegarde de la valeur du droit
                                    chiffre2d = chiffred
                                    ' The snap is needed because the side searches that follow
                                    ' compare coordinates with = and would miss a neighbour if the
                                    ' loose dropped offset were kept.
                                    triangle31_3.Top = ctrl.Top
                                    triangle31_3.Left = ctrl.Left + 30
                                    ' Disabling the triangle marks it as placed, which is the same
                                    ' test every search here applies to other triangles; it also
                                    ' lets later drops of other pieces anchor to it.
                                    triangle31_3.Enabled = False
                                    ' trg1 selects the first branch for everything that follows:
                                    ' the right and lower searches, the exercise window and the
                                    ' counter.
                                    trg1 = 1

                                Else
                                    'si le droit n'est pas bon 
                                    'on ramène le triangle à sa place
                                    triangle31_3.Top = triangle31_2.Top
                                    ' A neighbour that is within tolerance but has the wrong
                                    ' colour rejects the drop. The triangle goes back to
                                    ' triangle31_2's position, and the handler ends with no window
                                    ' shown and no count added.
                                    triangle31_3.Left = triangle31_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' recherche le triangle droit seulement si le triangle gauche est poosé
        If trg1 = 1 Then
            ' This search runs only after a left anchor was found, so the triangle is already
            ' snapped; it looks for a level neighbour exactly 30 pixels to the right.
            For c = 1 To 61


                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    ' Every control on the panel is scanned for each of the 183 candidate names,
                    ' as in the anchor search.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' No height filter applies here, so any placed triangle at the exact
                            ' position qualifies, whatever its height on the panel.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The match must be exact: for ctrl2 at Left 260, the snapped
                                ' triangle must be at Left 230 and on the same Top.
                                If triangle31_3.Left + 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        'chiffrage du triangle trouvé
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g value is stored in chiffre3g, and trd1
                                        ' records that a second exercise row exists.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        'si le gauche n'est pas bon 
                                        'on ramène le triangle à sa place
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        ' This path re-enables the triangle, which undoes the
                                        ' Enabled = False set when it was snapped, so it can be
                                        ' dragged again after returning.
                                        triangle31_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Looks for a placed triangle exactly 53 pixels lower at the same Left. A match fills
        ' chiffre4h and sets trh1 for the third exercise row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, with this triangle at Top 100 and Left 230, the
                                ' neighbour must be at Top 153 and Left 230.
                                If triangle31_3.Top + 53 = ctrl3.Top And triangle31_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        'chiffrage du triangle trouvé
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        ' chiffrage is called with the h-side name, and its result
                                        ' in chiffreh is copied before any later call can change
                                        ' it.
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        'on ramène le triangle à sa place
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        ' A wrong colour below rejects the whole drop, even when
                                        ' the left and right neighbours already matched.
                                        triangle31_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' This overlap guard runs after any snapping. A disabled control with an odd suffix of 1,
        ' 3 or 5 at exactly the same position rejects the drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle31_3 itself. This loop would
                            ' otherwise find it, because the triangle has just been disabled at
                            ' that exact position.
                            If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                ' Enabled is restored around the move back, so the triangle can be
                                ' dragged again.
                                triangle31_3.Enabled = True
                                triangle31_3.Top = triangle31_2.Top
                                triangle31_3.Left = triangle31_2.Left
                                triangle31_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' The exercise is built only when the left anchor matched. A new calculseul window is
        ' created and shown before its fields are filled, so each accepted drop opens its own
        ' window.
        If trg1 = 1 Then
            Dim calculseuls = New calculseul
            calculseuls.Show()
            ' The first row pairs the anchor's value chiffre2d with chiffre1g. Any operation value
            ' other than 1 to 4 writes nothing to this row.
            If operation = 1 Then
                'addition
                calculseuls.chiffre1.Text = chiffre2d
                calculseuls.chiffre2.Text = chiffre1g
                calculseuls.signe1.Text = "+"

            ElseIf operation = 2 Then
                'soustraction
                If chiffre2d > chiffre1g Then
                    ' For subtraction the larger value is written first, so the displayed
                    ' difference is not negative. With chiffre2d at 5 and chiffre1g at 8 the row
                    ' reads 8 - 5, and equal values take the else branch.
                    calculseuls.chiffre1.Text = chiffre2d
                    calculseuls.chiffre2.Text = chiffre1g
                    calculseuls.signe1.Text = "-"

                Else
                    calculseuls.chiffre1.Text = chiffre1g
                    calculseuls.chiffre2.Text = chiffre2d
                    calculseuls.signe1.Text = "-"
                End If
            ElseIf operation = 3 Then
                'multiplication
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance; the result decides which factor is shown first.
                ' Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseuls.chiffre1.Text = chiffre2d
                    calculseuls.chiffre2.Text = chiffre1g

                Else
                    calculseuls.chiffre1.Text = chiffre1g
                    calculseuls.chiffre2.Text = chiffre2d

                End If
                ' Only the sign is set outside the If, because the multiplication sign is the same
                ' whichever order the factors take.
                calculseuls.signe1.Text = "x"

            ElseIf operation = 4 Then
                'division
                If chiffre2d > chiffre1g Then
                    ' Division also puts the larger value first. With chiffre2d at 2 and chiffre1g
                    ' at 8 the row reads 8 : 2.
                    calculseuls.chiffre1.Text = chiffre2d
                    calculseuls.chiffre2.Text = chiffre1g
                    calculseuls.signe1.Text = ":"

                Else
                    calculseuls.chiffre1.Text = chiffre1g
                    calculseuls.chiffre2.Text = chiffre2d
                    calculseuls.signe1.Text = ":"
                End If

            End If

            ' The second row pairs chiffre3g, from the right-hand neighbour, with this triangle's
            ' chiffre1d, using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    'addition
                    calculseuls.chiffre3.Text = chiffre3g
                    calculseuls.chiffre4.Text = chiffre1d
                    calculseuls.signe2.Text = "+"

                ElseIf operation = 2 Then
                    'soustraction
                    If chiffre3g > chiffre1d Then
                        calculseuls.chiffre3.Text = chiffre3g
                        calculseuls.chiffre4.Text = chiffre1d
                        calculseuls.signe2.Text = "-"

                    Else
                        calculseuls.chiffre3.Text = chiffre1d
                        calculseuls.chiffre4.Text = chiffre3g
                        calculseuls.signe2.Text = "-"

                    End If
                ElseIf operation = 3 Then
                    'multiplication
                    Randomize()
                    ' Each row makes its own random draw, so two product rows can show their
                    ' factors in different orders.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseuls.chiffre3.Text = chiffre3g
                        calculseuls.chiffre4.Text = chiffre1d

                    Else
                        calculseuls.chiffre3.Text = chiffre1d
                        calculseuls.chiffre4.Text = chiffre3g
                    End If
                    calculseuls.signe2.Text = "x"

                ElseIf operation = 4 Then
                    'division
                    If chiffre3g > chiffre1d Then
                        calculseuls.chiffre3.Text = chiffre3g
                        calculseuls.chiffre4.Text = chiffre1d
                        calculseuls.signe2.Text = ":"

                    Else
                        calculseuls.chiffre3.Text = chiffre1d
                        calculseuls.chiffre4.Text = chiffre3g
                        calculseuls.signe2.Text = ":"

                    End If

                End If

            End If
            ' The third row pairs chiffre4h, from the neighbour below, with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    'addition
                    calculseuls.chiffre5.Text = chiffre4h
                    calculseuls.chiffre6.Text = chiffre1b
                    calculseuls.signe3.Text = "+"

                ElseIf operation = 2 Then
                    'soustraction
                    If chiffre4h > chiffre1b Then
                        calculseuls.chiffre5.Text = chiffre4h
                        calculseuls.chiffre6.Text = chiffre1b
                        calculseuls.signe3.Text = "-"

                    Else
                        calculseuls.chiffre5.Text = chiffre1b
                        calculseuls.chiffre6.Text = chiffre4h
                        calculseuls.signe3.Text = "-"

                    End If
                ElseIf operation = 3 Then
                    'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseuls.chiffre5.Text = chiffre4h
                        calculseuls.chiffre6.Text = chiffre1b

                    Else
                        calculseuls.chiffre5.Text = chiffre1b
                        calculseuls.chiffre6.Text = chiffre4h

                    End If
                    calculseuls.signe3.Text = "x"

                ElseIf operation = 4 Then
                    'division
                    If chiffre4h > chiffre1b Then
                        calculseuls.chiffre5.Text = chiffre4h
                        calculseuls.chiffre6.Text = chiffre1b
                        calculseuls.signe3.Text = ":"

                    Else
                        calculseuls.chiffre5.Text = chiffre1b
                        calculseuls.chiffre6.Text = chiffre4h
                        calculseuls.signe3.Text = ":"

                    End If
                End If

            End If

            ' A row with no matching neighbour is shown as slashes and its result box is disabled,
            ' so it cannot be typed into.
            If trd1 = 0 Then
                calculseuls.chiffre3.Text = "/"
                calculseuls.chiffre4.Text = "/"
                calculseuls.resultat2.Text = "/"
                calculseuls.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseuls.chiffre5.Text = "/"
                calculseuls.chiffre6.Text = "/"
                calculseuls.resultat3.Text = "/"
                calculseuls.resultat3.Enabled = False

            End If

            ' The total box is disabled only when both extra rows are missing, which leaves an
            ' exercise of one row.
            If trd1 = 0 And trh1 = 0 Then
                calculseuls.total.Text = "/"
                calculseuls.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' x. m1 and m2 are set whenever this window is built; m3 to m6 are set only for rows
            ' that matched.
            If chiffremultiple = 1 Then
                calculseuls.m1.Text = nombrechiffre & " x"
                calculseuls.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseuls.m3.Text = nombrechiffre & " x"
                    calculseuls.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calculseuls.m5.Text = nombrechiffre & " x"
                    calculseuls.m6.Text = nombrechiffre & " x"


                End If

            End If

        End If
        ' The second branch runs only when no left anchor was found. It mirrors the first branch,
        ' with the anchor 30 pixels to the right of this triangle.
        If trg1 = 0 Then

            'recherche du triangle gauche
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                'triangle trouvé donc recherche de la couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is measured against ctrl.Left - 30. For ctrl at
                                ' Left 260 the triangle must land between 220 and 240, and it is
                                ' snapped to 230.
                                If triangle31_3.Top - ctrl.Top <= 10 And triangle31_3.Top - ctrl.Top >= -10 And triangle31_3.Left - (ctrl.Left - 30) <= 10 And triangle31_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        'chiffrage du triangle trouvé
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        ' The anchor's g value becomes chiffre2g. gauche is set
                                        ' only in this branch and is not among the flags cleared
                                        ' at the start of the handler.
                                        chiffrage()
                                        'sauvegarde de la valeur du gauche
                                        chiffre2g = chiffreg

                                        triangle31_3.Top = ctrl.Top
                                        triangle31_3.Left = ctrl.Left - 30
                                        triangle31_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        'si le gauche n'est pas bon 
                                        'on rmène le triangle à sa place
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        ' As in the first branch, a wrong colour within tolerance
                                        ' sends the triangle back and ends the handler without a
                                        ' window.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' recherche triangle droit
            If trg2 = 1 Then
                ' After the snap, a neighbour exactly 30 pixels to the left is searched for. Its d
                ' side is valued into chiffre3d, and trd2 is set.
                For c = 1 To 61


                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, with the triangle snapped to Left 230, the
                                    ' neighbour must be at Left 200 on the same Top.
                                    If triangle31_3.Left - 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            'chiffrage du triangle trouvé
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            'si le droit n'est pas bon 
                                            'on ramène le triangle à sa place
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            ' The triangle is re-enabled because the snap above
                                            ' had disabled it.
                                            triangle31_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' This is the same search for a neighbour below as in the first branch; it stores into
            ' chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The match is exact: the neighbour's Top must be this
                                    ' triangle's Top plus 53, at the same Left.
                                    If triangle31_3.Top + 53 = ctrl3.Top And triangle31_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            'chiffrage du triangle trouvé
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            'on ramène le triangle à sa place
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The same overlap guard runs for this branch, again after snapping, and again skips
            ' triangle31_3 by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                    triangle31_3.Enabled = True
                                    triangle31_3.Top = triangle31_2.Top
                                    triangle31_3.Left = triangle31_2.Left
                                    triangle31_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' The exercise for this branch pairs chiffre2g with chiffre1d in the first row,
            ' chiffre3d with chiffre1g in the second, and chiffre4h with chiffre1b in the third.
            If trg2 = 1 Then
                Dim calculseuls As New calculseul
                calculseuls.Show()
                If operation = 1 Then
                    'addition
                    calculseuls.chiffre1.Text = chiffre2g
                    calculseuls.chiffre2.Text = chiffre1d
                    calculseuls.signe1.Text = "+"

                ElseIf operation = 2 Then
                    'soustraction
                    If chiffre2g > chiffre1d Then
                        calculseuls.chiffre1.Text = chiffre2g
                        calculseuls.chiffre2.Text = chiffre1d
                        calculseuls.signe1.Text = "-"

                    Else
                        calculseuls.chiffre1.Text = chiffre1d
                        calculseuls.chiffre2.Text = chiffre2g
                        calculseuls.signe1.Text = "-"

                    End If
                ElseIf operation = 3 Then
                    'multiplication
                    Randomize()
                    ' This is the same draw of 1 or 2 as above; it picks the factor order for the
                    ' first row only.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseuls.chiffre1.Text = chiffre2g
                        calculseuls.chiffre2.Text = chiffre1d

                    Else
                        calculseuls.chiffre1.Text = chiffre1d
                        calculseuls.chiffre2.Text = chiffre2g

                    End If
                    calculseuls.signe1.Text = "x"

                ElseIf operation = 4 Then
                    'division
                    If chiffre2g > chiffre1d Then
                        calculseuls.chiffre1.Text = chiffre2g
                        calculseuls.chiffre2.Text = chiffre1d
                        calculseuls.signe1.Text = ":"

                    Else
                        calculseuls.chiffre1.Text = chiffre1d
                        calculseuls.chiffre2.Text = chiffre2g
                        calculseuls.signe1.Text = ":"
                    End If

                End If

                ' The second row exists only if the left neighbour matched. It uses the same four
                ' operation cases, each ordering its values as before.
                If trd2 = 1 Then
                    If operation = 1 Then
                        'addition
                        calculseuls.chiffre3.Text = chiffre3d
                        calculseuls.chiffre4.Text = chiffre1g
                        calculseuls.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        'soustraction
                        If chiffre3d > chiffre1g Then
                            calculseuls.chiffre3.Text = chiffre3d
                            calculseuls.chiffre4.Text = chiffre1g
                            calculseuls.signe2.Text = "-"

                        Else
                            calculseuls.chiffre3.Text = chiffre1g
                            calculseuls.chiffre4.Text = chiffre3d
                            calculseuls.signe2.Text = "-"

                        End If
                    ElseIf operation = 3 Then
                        'multiplication
                        Randomize()
                        ' The second row draws its order independently of the first row.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseuls.chiffre3.Text = chiffre3d
                            calculseuls.chiffre4.Text = chiffre1g

                        Else
                            calculseuls.chiffre3.Text = chiffre1g
                            calculseuls.chiffre4.Text = chiffre3d

                        End If
                        calculseuls.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        'division
                        If chiffre3d > chiffre1g Then
                            calculseuls.chiffre3.Text = chiffre3d
                            calculseuls.chiffre4.Text = chiffre1g
                            calculseuls.signe2.Text = ":"

                        Else
                            calculseuls.chiffre3.Text = chiffre1g
                            calculseuls.chiffre4.Text = chiffre3d
                            calculseuls.signe2.Text = ":"

                        End If

                    End If

                End If
                ' The third row is the same as in the first branch, because chiffre4h and
                ' chiffre1b are the pair in both branches.
                If trh2 = 1 Then
                    If operation = 1 Then
                        'addition
                        calculseuls.chiffre5.Text = chiffre4h
                        calculseuls.chiffre6.Text = chiffre1b
                        calculseuls.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        'soustraction
                        If chiffre4h > chiffre1b Then
                            calculseuls.chiffre5.Text = chiffre4h
                            calculseuls.chiffre6.Text = chiffre1b
                            calculseuls.signe3.Text = "-"

                        Else
                            calculseuls.chiffre5.Text = chiffre1b
                            calculseuls.chiffre6.Text = chiffre4h
                            calculseuls.signe3.Text = "-"

                        End If
                    ElseIf operation = 3 Then
                        'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseuls.chiffre5.Text = chiffre4h
                            calculseuls.chiffre6.Text = chiffre1b

                        Else
                            calculseuls.chiffre5.Text = chiffre1b
                            calculseuls.chiffre6.Text = chiffre4h

                        End If
                        calculseuls.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        'division
                        If chiffre4h > chiffre1b Then
                            calculseuls.chiffre5.Text = chiffre4h
                            calculseuls.chiffre6.Text = chiffre1b
                            calculseuls.signe3.Text = ":"

                        Else
                            calculseuls.chiffre5.Text = chiffre1b
                            calculseuls.chiffre6.Text = chiffre4h
                            calculseuls.signe3.Text = ":"

                        End If
                    End If

                End If

                ' Placeholders for missing rows follow the same rules as in the first branch,
                ' keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calculseuls.chiffre3.Text = "/"
                    calculseuls.chiffre4.Text = "/"
                    calculseuls.resultat2.Text = "/"
                    calculseuls.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseuls.chiffre5.Text = "/"
                    calculseuls.chiffre6.Text = "/"
                    calculseuls.resultat3.Text = "/"
                    calculseuls.resultat3.Enabled = False

                End If

                ' The total is disabled only when neither extra neighbour matched.
                If trd2 = 0 And trh2 = 0 Then
                    calculseuls.total.Text = "/"
                    calculseuls.total.Enabled = False
                End If
                ' The m labels use the same rule as above, keyed on this branch's flags.
                If chiffremultiple = 1 Then
                    calculseuls.m1.Text = nombrechiffre & " x"
                    calculseuls.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseuls.m3.Text = nombrechiffre & " x"
                        calculseuls.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calculseuls.m5.Text = nombrechiffre & " x"
                        calculseuls.m6.Text = nombrechiffre & " x"


                    End If

                End If

            End If


        End If
        ' The third branch runs only when neither horizontal anchor matched. The anchor is then a
        ' triangle below, and this triangle is placed 53 pixels above it.
        If trg1 = 0 And trg2 = 0 Then
            'pas de premier triangle pivot relié par un nombre a gauche
            'ni à droite donc recherche du triangle haut
            For a = 1 To 61


                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Like the other anchor searches, this one keeps the height filter
                            ' against socle1 and triangle1_1.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'triangle trouvé donc recherche de la couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The vertical test requires Top - ctrl.Top + 53 to lie within
                                ' plus or minus 10, and the horizontal test requires the offset
                                ' from ctrl.Left to lie within 10. For ctrl at Top 200, the
                                ' triangle's Top must be between 137 and 157, and it is snapped to
                                ' 147.
                                If triangle31_3.Top - ctrl.Top + 53 <= 10 And triangle31_3.Top - ctrl.Top + 53 >= -10 And triangle31_3.Left - ctrl.Left <= 10 And triangle31_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        'chiffrage du triangle trouvé
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h value is stored in chiffre2h, and the
                                        ' triangle is snapped to the anchor's Left, 53 pixels
                                        ' above it, then disabled.
                                        chiffre2h = chiffreh
                                        triangle31_3.Top = ctrl.Top - 53
                                        triangle31_3.Left = ctrl.Left
                                        triangle31_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        'si le bas n'est pas bon 
                                        'on ramène le triangle à sa place
                                        triangle31_3.Top = triangle31_2.Top
                                        triangle31_3.Left = triangle31_2.Left
                                        ' A wrong colour on the anchor below sends the triangle
                                        ' back without re-enabling it, as in the other anchor
                                        ' searches.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' recherche du triangle droit
            If trg3 = 1 Then
                ' After the snap, a level neighbour exactly 30 pixels to the left is checked on
                ' its d side. Its value goes to chiffre3d, and trd3 is set.
                For c = 1 To 61


                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The coordinates must be equal: for the triangle at Left 230,
                                    ' ctrl2 must be at Left 200.
                                    If triangle31_3.Left - 30 = ctrl2.Left And triangle31_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'chiffrage du triangle trouvé
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'si le droit n'est pas bon 
                                            'on ramène le triangle à sa place
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True
                                            ' The triangle is re-enabled before it returns,
                                            ' because the anchor snap had disabled it.
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' recherche du triangle gauche
            If trg3 = 1 Then
                ' A level neighbour exactly 30 pixels to the right is then checked on its g side.
                ' chiffrage is called, its chiffreg result is stored in chiffre3g, and trd3 is
                ' set.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' For the triangle at Left 230, ctrl3 must be at Left 260 on
                                    ' the same Top.
                                    If triangle31_3.Left + 30 = ctrl3.Left And triangle31_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'chiffrage du triangle trouvé
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            'si le gauche n'est pas bon 
                                            'on ramène le triangle à sa place
                                            triangle31_3.Top = triangle31_2.Top
                                            triangle31_3.Left = triangle31_2.Left
                                            triangle31_3.Enabled = True
                                            ' A wrong colour on this side rejects the drop even
                                            ' though the anchor below matched.
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard repeats for the third branch, after the snap above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle31_3.Top = ctrl4.Top And triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                    triangle31_3.Enabled = True
                                    triangle31_3.Top = triangle31_2.Top
                                    triangle31_3.Left = triangle31_2.Left
                                    triangle31_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The exercise for the third branch has chiffre2h with chiffre1b in the first row,
            ' chiffre3d with chiffre1g in the second when trd3 is set, and chiffre4h with
            ' chiffre1b in the third when trh3 is set.
            If trg3 = 1 Then
                Dim calculseuls = New calculseul
                calculseuls.Show()
                If operation = 1 Then
                    'addition
                    calculseuls.chiffre1.Text = chiffre2h
                    calculseuls.chiffre2.Text = chiffre1b
                    calculseuls.signe1.Text = "+"

                ElseIf operation = 2 Then
                    'soustraction
                    If chiffre2h > chiffre1b Then
                        calculseuls.chiffre1.Text = chiffre2h
                        calculseuls.chiffre2.Text = chiffre1b
                        calculseuls.signe1.Text = "-"

                    Else
                        calculseuls.chiffre1.Text = chiffre1b
                        calculseuls.chiffre2.Text = chiffre2h
                        calculseuls.signe1.Text = "-"

                    End If
                ElseIf operation = 3 Then
                    'multiplication
                    Randomize()
                    ' This draw of 1 or 2 picks the factor order for the first row of this branch.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseuls.chiffre1.Text = chiffre2h
                        calculseuls.chiffre2.Text = chiffre1b

                    Else
                        calculseuls.chiffre1.Text = chiffre1b
                        calculseuls.chiffre2.Text = chiffre2h

                    End If
                    calculseuls.signe1.Text = "x"

                ElseIf operation = 4 Then
                    'division
                    If chiffre2h > chiffre1b Then
                        calculseuls.chiffre1.Text = chiffre2h
                        calculseuls.chiffre2.Text = chiffre1b
                        calculseuls.signe1.Text = ":"

                    Else
                        calculseuls.chiffre1.Text = chiffre1b
                        calculseuls.chiffre2.Text = chiffre2h
                        calculseuls.signe1.Text = ":"
                    End If

                End If

                ' The second row is filled from chiffre3d and chiffre1g, with the same ordering as
                ' the second branch.
                If trd3 = 1 Then
                    If operation = 1 Then
                        'addition
                        calculseuls.chiffre3.Text = chiffre3d
                        calculseuls.chiffre4.Text = chiffre1g
                        calculseuls.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        'soustraction
                        If chiffre3d > chiffre1g Then
                            calculseuls.chiffre3.Text = chiffre3d
                            calculseuls.chiffre4.Text = chiffre1g
                            calculseuls.signe2.Text = "-"

                        Else
                            calculseuls.chiffre3.Text = chiffre1g
                            calculseuls.chiffre4.Text = chiffre3d
                            calculseuls.signe2.Text = "-"

                        End If
                    ElseIf operation = 3 Then
                        'multiplication
                        Randomize()
                        ' This row makes an independent random draw for its factor order.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseuls.chiffre3.Text = chiffre3d
                            calculseuls.chiffre4.Text = chiffre1g

                        Else
                            calculseuls.chiffre3.Text = chiffre1g
                            calculseuls.chiffre4.Text = chiffre3d

                        End If
                        calculseuls.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        'division
                        If chiffre3d > chiffre1g Then
                            calculseuls.chiffre3.Text = chiffre3d
                            calculseuls.chiffre4.Text = chiffre1g
                            calculseuls.signe2.Text = ":"

                        Else
                            calculseuls.chiffre3.Text = chiffre1g
                            calculseuls.chiffre4.Text = chiffre3d
                            calculseuls.signe2.Text = ":"

                        End If

                    End If

                End If
                ' The third row is built from chiffre4h and chiffre1b in the same way as in the
                ' other branches.
                If trh3 = 1 Then
                    If operation = 1 Then
                        'addition
                        calculseuls.chiffre5.Text = chiffre4h
                        calculseuls.chiffre6.Text = chiffre1b
                        calculseuls.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        'soustraction
                        If chiffre4h > chiffre1b Then
                            calculseuls.chiffre5.Text = chiffre4h
                            calculseuls.chiffre6.Text = chiffre1b
                            calculseuls.signe3.Text = "-"

                        Else
                            calculseuls.chiffre5.Text = chiffre1b
                            calculseuls.chiffre6.Text = chiffre4h
                            calculseuls.signe3.Text = "-"

                        End If
                    ElseIf operation = 3 Then
                        'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseuls.chiffre5.Text = chiffre4h
                            calculseuls.chiffre6.Text = chiffre1b

                        Else
                            calculseuls.chiffre5.Text = chiffre1b
                            calculseuls.chiffre6.Text = chiffre4h

                        End If
                        calculseuls.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        'division
                        If chiffre4h > chiffre1b Then
                            calculseuls.chiffre5.Text = chiffre4h
                            calculseuls.chiffre6.Text = chiffre1b
                            calculseuls.signe3.Text = ":"

                        Else
                            calculseuls.chiffre5.Text = chiffre1b
                            calculseuls.chiffre6.Text = chiffre4h
                            calculseuls.signe3.Text = ":"

                        End If
                    End If

                End If

                ' Missing rows become slashes, and their result boxes are disabled, keyed on trd3
                ' and trh3.
                If trd3 = 0 Then
                    calculseuls.chiffre3.Text = "/"
                    calculseuls.chiffre4.Text = "/"
                    calculseuls.resultat2.Text = "/"
                    calculseuls.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseuls.chiffre5.Text = "/"
                    calculseuls.chiffre6.Text = "/"
                    calculseuls.resultat3.Text = "/"
                    calculseuls.resultat3.Enabled = False

                End If

                ' The total is disabled only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calculseuls.total.Text = "/"
                    calculseuls.total.Enabled = False
                End If
                ' The m labels are prefixed with nombrechiffre only when chiffremultiple is 1, and
                ' only for rows that exist.
                If chiffremultiple = 1 Then
                    calculseuls.m1.Text = nombrechiffre & " x"
                    calculseuls.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseuls.m3.Text = nombrechiffre & " x"
                        calculseuls.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calculseuls.m5.Text = nombrechiffre & " x"
                        calculseuls.m6.Text = nombrechiffre & " x"


                    End If

                End If

            End If
        End If

        ' Reaching this point means no mismatch or overlap ended the handler. Each accepted anchor
        ' adds one to compteurtriangle, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was found, the triangle returns to triangle31_2's position. Enabled is
        ' unchanged here, because this call clears it only when an anchor matches.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle31_3.Top = triangle31_2.Top
            triangle31_3.Left = triangle31_2.Left
        End If



    End Sub

End Class
