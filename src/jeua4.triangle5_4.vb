' Handles the mouse release on the draggable piece triangle5_4: a right-button release swaps it
' for triangle5_5, and any other release tries to snap it against a disabled triangle already
' placed in Panel1. Three attachment positions are tried in a fixed order: 30 px right of a placed
' triangle, 30 px left of one, then 53 px below one. Each later position is tried only if no
' earlier one snapped. Once snapped, the piece is disabled and its two other edges are matched
' against neighbours at exact offsets, with couleur_triangle() and chiffrage() returning each
' contact's code and number through shared variables. A code clash or an exact overlap sends the
' piece back to triangle5_1's position and stops; otherwise a calculseul window is opened with one
' row per touching pair, and compteur counts successful placements.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Reads the shared values operation, chiffremultiple and nombrechiffre, and writes shared
    ''' variables declared outside this method (the tr* flags, the chiffre* numbers, couleur1,
    ''' chiffre, gauche, compteurtriangle). Every Exit Sub below leaves the counter and any
    ''' calculseul window untouched, so only a drop that passes all checks counts.
    ''' </summary>
    Private Sub triangle5_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_4.MouseUpEvent
        ' Button 2 is the right button: the piece is swapped for triangle5_5, which is brought to
        ' the front. The snap checks below do not run for triangle5_4.
        If e.button = 2 Then
            triangle5_4.Visible = False
            triangle5_5.Visible = True
            triangle5_5.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown; a release with any button other than 1
            ' or 2 still runs all the snap checks below and leaves _mouseDown as it was.
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for the piece's own three edges. Which one is used depends on the edge
        ' that touches. chiffre1g is paired with a neighbour's "d" entry, chiffre1d with a "g"
        ' entry, and chiffre1h with a "b" entry.
        chiffre1g = 6
        chiffre1d = 8
        chiffre1h = 7
        ' a runs 1..61 and b takes 1, 3, 5, which builds names such as "triangle12_3". Only odd
        ' second indices are snap targets here; even ones are used only by the overlap check
        ' further down.
        For a = 1 To 61 ' ici c'est pour identifier les triangle
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each built name is compared against every control in Panel1, so controls placed
                ' outside Panel1 can never be targets or neighbours.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". A length of 12 simply reaches past
                            ' the end of any of these names.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"


                            couleur_triangle()
                            ' Snaps within ±10 px on both axes around (ctrl.Left + 30, ctrl.Top).
                            ' Example: a placed triangle at Left 100, Top 200 and a piece dropped
                            ' at Left 137, Top 192 give 137 - 130 = 7 and 192 - 200 = -8, both in
                            ' range, so the piece is moved to Left 130, Top 200.
                            If triangle5_4.Top - ctrl.Top <= 10 And triangle5_4.Top - ctrl.Top >= -10 And triangle5_4.Left - (ctrl.Left + 30) <= 10 And triangle5_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Codes 3 and 4 are accepted for this contact. Code 4 is accepted
                                ' by every contact test in this method, while 1, 2 and 3 each fit
                                ' only one kind of contact.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage() is driven by the shared variable chiffre, and
                                    ' its result for this contact is read back from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle5_4.Top = ctrl.Top ' remet le triangle à la place de son modèle
                                    triangle5_4.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece makes it count as placed, so
                                    ' later drops of other pieces will find it as a target or
                                    ' neighbour.
                                    triangle5_4.Enabled = False
                                    ' Setting trg1 blocks the left and below attachment attempts
                                    ' further down, because those run only while trg1 is 0.
                                    trg1 = 1
                                Else
                                    ' A code clash returns the piece to triangle5_1's position and
                                    ' stops. No window opens and the counter is not incremented.
                                    ' Enabled is not touched here because this branch never
                                    ' disabled the piece.
                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' After a snap, positions are exact multiples of the offsets, so neighbours are found by
        ' exact equality rather than a tolerance.
        If trg1 = 1 Then
            For c = 1 To 61 ' ici c'est pour identifier les triangle
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's "g" entry faces the piece's chiffre1g-side edge;
                                ' its number ends up in row 2 paired with chiffre1d.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()
                                ' The neighbour must be exactly 30 px to the right at the same
                                ' Top. For example, a piece at Left 130, Top 200 needs a neighbour
                                ' at Left 160, Top 200.
                                If triangle5_4.Left + 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then

                                    ' For this contact, codes 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()
                                        ' Kept for row 2 of the window (chiffre3/chiffre4), paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        triangle5_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third contact is a triangle directly above the piece, whose "b" entry is paired with
        ' chiffre1h in row 3.
        If trg1 = 1 Then
            For f = 1 To 61 ' ici c'est pour identifier les triangle
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"


                                couleur_triangle()
                                ' Exactly 53 px higher at the same Left. For example, a piece at
                                ' Top 200, Left 130 needs a neighbour at Top 147, Left 130.
                                If triangle5_4.Top - 53 = ctrl3.Top And triangle5_4.Left = ctrl3.Left Then

                                    ' For a contact from above, codes 1 and 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                        chiffrage()
                                        ' Saved in chiffre4b for row 3 of the window.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        triangle5_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'ici il faut vérifier qu'aucun triangle n'est détecté sous cette position

        For h = 1 To 61 ' ici c'est pour identifier les triangle
            ' Even second indices (2, 4, 6) are checked only for overlap. This check runs whether
            ' or not trg1 was set, so an unsnapped piece lying exactly on one of them is also sent
            ' back here, before the left and below attempts get a chance.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Only an exact match of Top and Left counts as an overlap.
                            ' triangle5_4 itself is excluded by name, since it is disabled and
                            ' trivially at its own position after a snap.
                            If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then

                                triangle5_4.Enabled = True
                                triangle5_4.Top = triangle5_1.Top
                                triangle5_4.Left = triangle5_1.Left
                                triangle5_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' récupèrer les 2 chiffre encodés et l'opération afin de calculer le résultat
        If trg1 = 1 Then
            ' A fresh window is opened for every successful drop. Show returns at once, so the
            ' labels below are filled after the window is already visible.
            Dim calculseul As New calculseul
            calculseul.Show()
            'gestion des différentes opérations
            If operation = 1 Then 'addition
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
                ' Subtraction always puts the larger number first so the result is not negative.
                ' For example, 9 and 6 give "9 - 6", while 4 and 6 give "6 - 4". Equal values take
                ' the Else branch, which makes no visible difference.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication

                ' Randomize reseeds from the timer. Rnd() lies in [0, 1), so Int(2 * Rnd() + 1) is
                ' 1 or 2, and the two factors are shown in a random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then 'division
                ' Division uses the same larger-first rule as subtraction. For example, 8 and 2
                ' give "8 : 2"; this does not ensure the division is exact.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only if the right-hand neighbour was found and accepted.
            If trd1 = 1 Then
                If operation = 1 Then 'addition

                    ' The neighbour's "g" number goes first and chiffre1d second, mirroring row
                    ' 1's order.
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d

                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction

                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only if the neighbour above was found and accepted.
            If trh1 = 1 Then
                If operation = 1 Then 'addition
                    ' The above neighbour's "b" number is paired with chiffre1h.
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then 'soustraction

                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If

            End If

            'remplacement du "/" au cas ou

            If trd1 = 0 Then
                ' A missing row is shown as "/" and its result field is disabled, so nothing can
                ' be typed for a pair that does not exist.
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, i.e. the drop touched a
            ' single triangle.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in a present row is prefixed with
            ' nombrechiffre and " x". Rows 2 and 3 get it only if they were filled, so their m
            ' labels keep their default text otherwise.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then calculseul.m3.Text = nombrechiffre & " x" : calculseul.m4.Text = nombrechiffre & " x"
                If trh1 = 1 Then calculseul.m5.Text = nombrechiffre & " x" : calculseul.m6.Text = nombrechiffre & " x"
            End If


        End If

        ' Second attempt: the piece is snapped to the left of a placed triangle, tried only when
        ' the right-side attempt found nothing.
        If trg1 = 0 Then
            For a = 1 To 61 ' ici c'est pour identifier les triangle
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The placed triangle's "g" entry is the one facing the piece in
                                ' this attachment.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"


                                couleur_triangle()
                                ' Snaps within ±10 px around (ctrl.Left - 30, ctrl.Top). Example:
                                ' a placed triangle at Left 100, Top 200 and a drop at Left 74,
                                ' Top 205 give 74 - 70 = 4 and 5, both in range, so the piece is
                                ' moved to Left 70, Top 200.
                                If triangle5_4.Top - ctrl.Top <= 10 And triangle5_4.Top - ctrl.Top >= -10 And triangle5_4.Left - (ctrl.Left - 30) <= 10 And triangle5_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 2 and 4 are accepted, the same set as the "g" check in
                                    ' the first attempt.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' Row 1 of this window pairs chiffre2g with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle5_4.Top = ctrl.Top
                                        triangle5_4.Left = ctrl.Left - 30
                                        triangle5_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only here and is never reset in this
                                        ' method.
                                        gauche = 1
                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the placed triangle on the right, the second neighbour is sought 30 px to the
            ' piece's left; its "d" entry is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 ' ici c'est pour identifier les triangle
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()
                                    ' For example, a piece at Left 70, Top 200 needs a neighbour
                                    ' at Left 40, Top 200.
                                    If triangle5_4.Left - 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            ' Saved in chiffre3d, which is read for row 2 of the
                                            ' calcul window.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third contact is again a triangle 53 px above the piece, using the same "b"
            ' entry, accepted codes and chiffre4b as the first attempt. Only one attempt snaps per
            ' release, so sharing chiffre4b does not mix values.
            If trg2 = 1 Then
                For f = 1 To 61 ' ici c'est pour identifier les triangle
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                    couleur_triangle()
                                    If triangle5_4.Top - 53 = ctrl3.Top And triangle5_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same exact-overlap check on even-suffixed triangles. It runs even when trg2 is 0,
            ' testing the piece at its unsnapped drop position.
            For h = 1 To 61 ' ici c'est pour identifier les triangle
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then

                                    triangle5_4.Enabled = True
                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left
                                    triangle5_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Rows: chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
            ' chiffre1h. Ordering rules per operation are the same as in the first window.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then 'addition
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then 'addition
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then 'division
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

                ' Row 3 is filled only when the neighbour above was accepted.
                If trh2 = 1 Then
                    If operation = 1 Then 'addition
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then 'division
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


                'remplacement du "/" au cas ou

                If trd2 = 0 Then
                    ' Absent rows are shown as "/" and their result fields are disabled, as for
                    ' the first window.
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
                ' Only a drop with neither extra neighbour disables total.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Prefixes the labels of present rows when chiffremultiple is 1, as above.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then calcul.m3.Text = nombrechiffre & " x" : calcul.m4.Text = nombrechiffre & " x"
                    If trh2 = 1 Then calcul.m5.Text = nombrechiffre & " x" : calcul.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If

        ' Third attempt, only when neither side attachment snapped: the piece is placed 53 px
        ' below a placed triangle, touching that triangle's "b" entry with its chiffre1h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 ' ici c'est pour identifier les triangle
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The "b" entry of the placed triangle is the one facing the piece
                                ' from above.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"

                                couleur_triangle()
                                ' Snaps within ±10 px around (ctrl.Left, ctrl.Top + 53). Example:
                                ' a placed triangle at Left 100, Top 200 and a drop at Left 95,
                                ' Top 258 give 258 - 200 - 53 = 5 and 95 - 100 = -5, so the piece
                                ' is moved to Left 100, Top 253.
                                If triangle5_4.Top - ctrl.Top - 53 <= 10 And triangle5_4.Top - ctrl.Top - 53 >= -10 And triangle5_4.Left - ctrl.Left <= 10 And triangle5_4.Left - ctrl.Left >= -10 Then

                                    ' Codes 1 and 4 are accepted, the same set as the
                                    ' above-contact checks in the other attempts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle5_4.Top = ctrl.Top + 53 ' remet le triangle à la place de son modèle
                                        triangle5_4.Left = ctrl.Left
                                        triangle5_4.Enabled = False
                                        ' trg3 gates the two neighbour searches, the window and
                                        ' the counter below.
                                        trg3 = 1
                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        ' A clash returns the piece and stops; the piece was not
                                        ' disabled in this branch.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here the side neighbours are on both sides: first the one 30 px to the left, whose
            ' "d" entry is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 ' ici c'est pour identifier les triangle
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()
                                    ' For example, a piece at Left 100, Top 253 needs a neighbour
                                    ' at Left 70, Top 253.
                                    If triangle5_4.Left - 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then the one 30 px to the right, whose "g" entry is paired with chiffre1d and stored
            ' in chiffre4g for row 3.
            If trg3 = 1 Then
                For f = 1 To 61 ' ici c'est pour identifier les triangle
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()
                                    ' For example, a piece at Left 100 needs a neighbour at Left
                                    ' 130 with the same Top.
                                    If triangle5_4.Left + 30 = ctrl3.Left And triangle5_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same exact-overlap check, also run when trg3 is 0.
            For h = 1 To 61 ' ici c'est pour identifier les triangle
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then

                                    triangle5_4.Enabled = True
                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left
                                    triangle5_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Rows: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d. The sign and ordering rules per operation match the other windows.
            If trg3 = 1 Then
                Dim calculs As New calculseul
                calculs.Show()
                If operation = 1 Then 'addition
                    calculs.chiffre1.Text = chiffre2b
                    calculs.chiffre2.Text = chiffre1h
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction

                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = "x"

                ElseIf operation = 4 Then 'division
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour was accepted.
                If trd3 = 1 Then
                    If operation = 1 Then 'addition
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction

                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when the right neighbour was accepted; it uses chiffre4g,
                ' not chiffre4b as in the other windows.
                If trh3 = 1 Then
                    If operation = 1 Then 'addition
                        calculs.chiffre5.Text = chiffre4g
                        calculs.chiffre6.Text = chiffre1d
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction

                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = "x"

                    ElseIf operation = 4 Then 'division
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = ":"
                    End If

                End If


                'remplacement du "/" au cas ou

                If trd3 = 0 Then
                    ' Absent rows are shown as "/" and their result fields are disabled.
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If
                ' total is disabled only when the piece touched just the triangle above it.
                If trd3 = 0 And trh3 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If
                ' Prefixes the labels of present rows when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    calculs.m1.Text = nombrechiffre & " x"
                    calculs.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then calculs.m3.Text = nombrechiffre & " x" : calculs.m4.Text = nombrechiffre & " x"
                    If trh3 = 1 Then calculs.m5.Text = nombrechiffre & " x" : calculs.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' No attachment snapped, so the piece goes back to triangle5_1's position. Rejections by
        ' code or overlap never reach this line, because they exit earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_4.Top = triangle5_1.Top
            triangle5_4.Left = triangle5_1.Left
        End If

        ' Reached only when a snap survived every code and overlap check; each failing path exits
        ' before this, so compteurtriangle counts accepted placements only.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
