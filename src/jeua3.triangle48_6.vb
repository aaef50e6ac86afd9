' Handles the release of the mouse over the draggable piece triangle48_6 in Panel1. A right click
' sways it for triangle48_1. Any other release tries up to three placements in order against
' disabled odd-suffix controls: beside a target using its "d" colour, beside it using its "g"
' colour, then below it using its "b" colour. Each placement needs a colour code from an accepted
' set. A snapped placement looks up two more neighbours at exact offsets and opens a calculseul
' form with operand pairs made from their values and the piece's fixed values, arranged by
' operation. State moves through class fields: couleur1 and chiffre are set before
' couleur_triangle() and chiffrage() are called, couleur and chiffred, chiffreg or chiffreb are
' read after them, the tr flags gate later phases, and compteurtriangle counts placements.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle48_6. The value 2 swaps pieces and
    ''' returns, and 1 also clears _mouseDown. Any other value skips both branches and goes straight
    ''' into the placement search. That search moves the piece, shows calculseul and bumps compteur
    ''' only when a placement is found.
    ''' </summary>
    Private Sub triangle48_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_6.MouseUpEvent

        ' The right button swaps this control for triangle48_1. The snap search below does not run
        ' afterwards.
        If e.button = 2 Then ' click droit handles
            ' The piece is hidden and triangle48_1 is shown in its place, with BringToFront
            ' putting it above any overlapping controls in Panel1.
            triangle48_6.Visible = False
            triangle48_1.Visible = True
            triangle48_1.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears _mouseDown; the placement search below runs for every button
        ' except 2.
        If e.button = 1 Then 'bouton gauche handles

            _mouseDown = False ' écouter mouvement souris
        End If

        ' All nine flags must start at 0. trg1, trg2 and trg3 record which placement snapped, and
        ' trd/trh record whether that placement's second and third neighbour was found. Later
        ' phases are gated on them, and the form shows "/" wherever they stay 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own fixed values. In every placement chiffre1g is paired with a
        ' neighbour's "d" value, chiffre1d with a "g" value and chiffre1h with a "b" value. For
        ' example, an addition in the first row shows chiffre2d + 2.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1h = 7

        ' First placement. The names triangle1_1, triangle1_3, triangle1_5 up to triangle61_5 (odd
        ' suffixes only) are built, and each is looked up by Name among Panel1's controls. A
        ' control outside Panel1, or with any other name, is never tried.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A target counts only when it is disabled, and only while the piece's Top
                        ' is above socle1.Top minus triangle1_1.Height. A drop at or below that
                        ' line gets no match in this placement.
                        If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                            ' si un triangle est vide

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix, so
                            ' "triangle12_3" gives couleur1 = "coul12_3d". couleur_triangle() is
                            ' called with that name set, and couleur is tested right after.
                            couleur_triangle()

                            ' The window is ±10 pixels on both axes around the point (ctrl.Top,
                            ' ctrl.Left + 30). A target at Top 100, Left 200 accepts a piece with
                            ' Top 90 to 110 and Left 220 to 240, and the snap below moves it to
                            ' Top 100, Left 230.
                            If triangle48_6.Top - ctrl.Top <= 10 And triangle48_6.Top - ctrl.Top >= -10 And triangle48_6.Left - (ctrl.Left + 30) <= 10 And triangle48_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The "d" colour accepts codes 1 through 4. Any other code inside
                                ' the window rejects the drop: the piece is sent back to
                                ' triangle48_1's position and the handler ends without touching
                                ' the counter.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is called with chiffre holding the same "coul…d"
                                    ' name. chiffred is read right after into chiffre2d, the
                                    ' operand paired with chiffre1g.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact spot, because the neighbour
                                    ' lookups below compare positions with = rather than a window.
                                    ' Disabling the piece marks it as placed, and trg1 gates the
                                    ' rest of this placement.
                                    triangle48_6.Top = ctrl.Top
                                    triangle48_6.Left = ctrl.Left + 30
                                    triangle48_6.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If
                Next
            Next

        Next
        'recherche des triangles de la deuxieme rangée 
        If trg1 = 1 Then

            ' Second lookup for the first placement. A disabled odd-suffix control whose Left is
            ' exactly the piece's Left + 30, on the same Top, supplies its "g" value. With the
            ' piece at Left 230, that is a control at Left 260.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            'triangle gauche
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                ' couleur_triangle() runs for every disabled candidate before the
                                ' position test, so couleur is recomputed even for controls that
                                ' are not adjacent.
                                couleur_triangle()
                                ' Both equalities must hold exactly. When no control matches, trd1
                                ' stays 0 and the second row of the form is blanked.
                                If triangle48_6.Left + 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                    ' A "g" neighbour accepts only codes 1 or 4. Any other code
                                    ' undoes the whole placement, including re-enabling the piece,
                                    ' which the snap had disabled.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second row of
                                        ' calculseul.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next

                Next
            Next

        End If


        If trg1 = 1 Then

            ' Third lookup. A control exactly 53 pixels higher (Top equal to the piece's Top − 53)
            ' at the same Left supplies its "b" value. With the piece at Top 100, that is a
            ' control at Top 47.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            'triangle bas

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                ' Only that exact position counts. With no match, trh1 stays 0 and
                                ' the third row is blanked.
                                If triangle48_6.Top - 53 = ctrl3.Top And triangle48_6.Left = ctrl3.Left Then
                                    ' The "b" colour accepts codes 3 or 4. Any other code returns
                                    ' and re-enables the piece, and the handler ends.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h in the third row of
                                        ' the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next

                Next

            Next

        End If

        ' Overlap check on the even-suffix names (_2, _4, _6). If the piece now sits exactly on a
        ' disabled one, it is returned and re-enabled. triangle48_6 itself has suffix 6 and is
        ' disabled after a snap, so the name exclusion stops it matching itself. This check runs
        ' whether or not the first placement snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then

                                ' Re-enabling undoes the disabling done by the snap, and Exit Sub
                                ' skips the form and the counter update.
                                triangle48_6.Enabled = True
                                triangle48_6.Top = triangle48_1.Top
                                triangle48_6.Left = triangle48_1.Left
                                triangle48_6.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next
            Next
        Next
        '--------------------let s be back to business-----------

        If trg1 = 1 Then
            ' A new calculseul form is created and shown for this placement, and its labels are
            ' filled on that same instance afterwards.
            Dim caclul As New calculseul
            caclul.Show()


            ' operation picks the sign and operand order. With chiffre2d = 5 and chiffre1g = 2,
            ' operation 1 shows 5 + 2, 2 shows 5 - 2, 4 shows 5 : 2, and 3 shows either order.
            If operation = 1 Then
                caclul.chiffre1.Text = chiffre2d

                caclul.chiffre2.Text = chiffre1g

                caclul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" and ":" the value that is greater under > goes first. On a tie, or when
                ' chiffre2d is smaller, chiffre1g leads: values 2 and 6 give 6 - 2.
                If chiffre2d > chiffre1g Then

                    caclul.chiffre1.Text = chiffre2d

                    caclul.chiffre2.Text = chiffre1g

                Else
                    caclul.chiffre1.Text = chiffre1g

                    caclul.chiffre2.Text = chiffre2d

                End If

                caclul.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields
                ' 1 or 2. That picks which operand leads for "x". A Rnd() of 0.7 gives 2.4, so mul
                ' is 2 and chiffre1g goes first. Randomize reseeds the generator before each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    caclul.chiffre1.Text = chiffre2d

                    caclul.chiffre2.Text = chiffre1g

                Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                    caclul.chiffre1.Text = chiffre1g

                    caclul.chiffre2.Text = chiffre2d

                End If

                caclul.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then

                    caclul.chiffre1.Text = chiffre2d

                    caclul.chiffre2.Text = chiffre1g

                Else
                    caclul.chiffre1.Text = chiffre1g

                    caclul.chiffre2.Text = chiffre2d

                End If

                caclul.signe1.Text = ":"

            End If


            ' The second row is filled only when the "g" neighbour was found. It pairs chiffre3g
            ' with chiffre1d under the same ordering rules as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    caclul.chiffre3.Text = chiffre3g

                    caclul.chiffre4.Text = chiffre1d

                    caclul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        caclul.chiffre3.Text = chiffre3g

                        caclul.chiffre4.Text = chiffre1d

                    Else
                        caclul.chiffre3.Text = chiffre1d

                        caclul.chiffre4.Text = chiffre3g

                    End If

                    caclul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        caclul.chiffre3.Text = chiffre3g

                        caclul.chiffre4.Text = chiffre1d

                    Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                        caclul.chiffre3.Text = chiffre1d

                        caclul.chiffre4.Text = chiffre3g

                    End If

                    caclul.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        caclul.chiffre3.Text = chiffre3g

                        caclul.chiffre4.Text = chiffre1d

                    Else
                        caclul.chiffre3.Text = chiffre1d

                        caclul.chiffre4.Text = chiffre3g

                    End If

                    caclul.signe2.Text = ":"

                End If

            End If

            ' The third row comes from the neighbour 53 pixels above and pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    caclul.chiffre5.Text = chiffre4b

                    caclul.chiffre6.Text = chiffre1h

                    caclul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        caclul.chiffre5.Text = chiffre4b

                        caclul.chiffre6.Text = chiffre1h

                    Else
                        caclul.chiffre5.Text = chiffre1h

                        caclul.chiffre6.Text = chiffre4b

                    End If

                    caclul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        caclul.chiffre5.Text = chiffre4b

                        caclul.chiffre6.Text = chiffre1h

                    Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                        caclul.chiffre5.Text = chiffre1h

                        caclul.chiffre6.Text = chiffre4b

                    End If

                    caclul.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        caclul.chiffre5.Text = chiffre4b

                        caclul.chiffre6.Text = chiffre1h

                    Else
                        caclul.chiffre5.Text = chiffre1h

                        caclul.chiffre6.Text = chiffre4b

                    End If

                    caclul.signe3.Text = ":"

                End If

            End If

            ' A row without a neighbour shows "/" in both operands and in its result box, and the
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then

                caclul.chiffre3.Text = "/"
                caclul.chiffre4.Text = "/"
                caclul.resultat2.Text = "/"
                caclul.resultat2.Enabled = False

            End If
            If trh1 = 0 Then

                caclul.chiffre5.Text = "/"
                caclul.chiffre6.Text = "/"
                caclul.resultat3.Text = "/"
                caclul.resultat3.Enabled = False

            End If


            ' The total is blanked and disabled only when neither extra row exists, so a placement
            ' with a single pair has no total to enter.
            If trd1 = 0 And trh1 = 0 Then

                caclul.total.Text = "/"
                caclul.total.Enabled = False

            End If
            'chiffre multiplié par
            If chiffremultiple = 1 Then
                ' With chiffremultiple = 1, each operand label gets nombrechiffre followed by " x"
                ' as a prefix. m3 to m6 are set only for rows that were filled, and unused rows'
                ' labels are left untouched.
                caclul.m1.Text = nombrechiffre & " x"
                caclul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    caclul.m3.Text = nombrechiffre & " x"
                    caclul.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    caclul.m5.Text = nombrechiffre & " x"
                    caclul.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If

        '------remplacement de l'image dans le bon triangle 

        If trg1 = 0 Then

            ' Second placement, tried only when the first did not snap. It uses the same
            ' odd-suffix targets with their "g" colour and a window around (ctrl.Top, ctrl.Left −
            ' 30). A target at Top 100, Left 200 accepts Left 160 to 180 and snaps the piece to
            ' Left 170.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                                ' si un triangle est vide

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle48_6.Top - ctrl.Top <= 10 And triangle48_6.Top - ctrl.Top >= -10 And triangle48_6.Left - (ctrl.Left - 30) <= 10 And triangle48_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only codes 1 or 4 are accepted, the same rule the "g"
                                    ' neighbour lookups use.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()


                                        ' chiffre2g is paired with chiffre1d in the first row.
                                        ' gauche is set to 1 only by this placement and is not
                                        ' read in this handler.
                                        chiffre2g = chiffreg

                                        triangle48_6.Top = ctrl.Top

                                        triangle48_6.Left = ctrl.Left - 30

                                        triangle48_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next
                Next

            Next
            '----chiffre des triangles de la deuxieme rangée 
            If trg2 = 1 Then

                ' Neighbour on the left. A control exactly 30 pixels further left on the same Top
                ' supplies its "d" value, with any code from 1 to 4 accepted. With the piece at
                ' Left 170, that is a control at Left 140.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                'triangle gauche
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle48_6.Left - 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in the second
                                            ' row.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next
                Next

            End If


            If trg2 = 1 Then
                ' This is the same "b" lookup as in the first placement: a control 53 pixels above
                ' at the same Left, codes 3 or 4, stored in chiffre4b for the third row.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                'triangle bas

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()
                                    If triangle48_6.Top - 53 = ctrl3.Top And triangle48_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next

                Next
            End If
            '--------------la debut de la rechercher du troisiéme triangle bis-------------
            For h = 1 To 61
                ' The overlap check is repeated for the second placement with the same
                ' self-exclusion. It runs inside the trg1 = 0 branch whether or not this placement
                ' snapped.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then

                                    triangle48_6.Enabled = True
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    triangle48_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next
            'calcul vers la droite------------------
            If trg2 = 1 Then
                ' The form mirrors the first placement's, but the first row pairs chiffre2g with
                ' chiffre1d and the second row pairs chiffre3d with chiffre1g.
                Dim caclul As New calculseul
                caclul.Show()


                If operation = 1 Then
                    caclul.chiffre1.Text = chiffre2g

                    caclul.chiffre2.Text = chiffre1d

                    caclul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2g = 3 and chiffre1d = 4, the form shows 4 - 3 (or 4 : 3), since
                    ' the piece's own value is the greater.
                    If chiffre2g > chiffre1d Then

                        caclul.chiffre1.Text = chiffre2g

                        caclul.chiffre2.Text = chiffre1d

                    Else
                        caclul.chiffre1.Text = chiffre1d

                        caclul.chiffre2.Text = chiffre2g

                    End If

                    caclul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        caclul.chiffre1.Text = chiffre2g

                        caclul.chiffre2.Text = chiffre1d

                    Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                        caclul.chiffre1.Text = chiffre1d

                        caclul.chiffre2.Text = chiffre2g

                    End If

                    caclul.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        caclul.chiffre1.Text = chiffre2g

                        caclul.chiffre2.Text = chiffre1d

                    Else
                        caclul.chiffre1.Text = chiffre1d

                        caclul.chiffre2.Text = chiffre2g

                    End If

                    caclul.signe1.Text = ":"

                End If

                ' The second row is filled from the "d" neighbour on the left, when one was found.
                If trd2 = 1 Then

                    If operation = 1 Then
                        caclul.chiffre3.Text = chiffre3d

                        caclul.chiffre4.Text = chiffre1g

                        caclul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            caclul.chiffre3.Text = chiffre3d

                            caclul.chiffre4.Text = chiffre1g

                        Else
                            caclul.chiffre3.Text = chiffre1g

                            caclul.chiffre4.Text = chiffre3d

                        End If

                        caclul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            caclul.chiffre3.Text = chiffre3d

                            caclul.chiffre4.Text = chiffre1g

                        Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                            caclul.chiffre3.Text = chiffre1g

                            caclul.chiffre4.Text = chiffre3d

                        End If

                        caclul.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            caclul.chiffre3.Text = chiffre3d

                            caclul.chiffre4.Text = chiffre1g

                        Else
                            caclul.chiffre3.Text = chiffre1g

                            caclul.chiffre4.Text = chiffre3d

                        End If

                        caclul.signe2.Text = ":"

                    End If

                End If

                ' The third row reuses chiffre4b and chiffre1h exactly as the first placement
                ' does.
                If trh2 = 1 Then

                    If operation = 1 Then
                        caclul.chiffre5.Text = chiffre4b

                        caclul.chiffre6.Text = chiffre1h

                        caclul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            caclul.chiffre5.Text = chiffre4b

                            caclul.chiffre6.Text = chiffre1h

                        Else
                            caclul.chiffre5.Text = chiffre1h

                            caclul.chiffre6.Text = chiffre4b

                        End If

                        caclul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            caclul.chiffre5.Text = chiffre4b

                            caclul.chiffre6.Text = chiffre1h

                        Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                            caclul.chiffre5.Text = chiffre1h

                            caclul.chiffre6.Text = chiffre4b

                        End If

                        caclul.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            caclul.chiffre5.Text = chiffre4b

                            caclul.chiffre6.Text = chiffre1h

                        Else
                            caclul.chiffre5.Text = chiffre1h

                            caclul.chiffre6.Text = chiffre4b

                        End If

                        caclul.signe3.Text = ":"

                    End If

                End If

                ' Rows are blanked using this placement's flags, trd2 and trh2.
                If trd2 = 0 Then

                    caclul.chiffre3.Text = "/"
                    caclul.chiffre4.Text = "/"
                    caclul.resultat2.Text = "/"
                    caclul.resultat2.Enabled = False

                End If
                If trh2 = 0 Then

                    caclul.chiffre5.Text = "/"
                    caclul.chiffre6.Text = "/"
                    caclul.resultat3.Text = "/"
                    caclul.resultat3.Enabled = False

                End If


                If trd2 = 0 And trh2 = 0 Then

                    caclul.total.Text = "/"
                    caclul.total.Enabled = False

                End If
                ' Multiplier prefixes are gated by trd2 and trh2 for this placement.
                If chiffremultiple = 1 Then
                    caclul.m1.Text = nombrechiffre & " x"
                    caclul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        caclul.m3.Text = nombrechiffre & " x"
                        caclul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        caclul.m5.Text = nombrechiffre & " x"
                        caclul.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If



        '-------------proposition vers en bas du premier triangle 3 D-------------
        '------remplacement de l'image dans le bon triangle 

        If trg1 = 0 And trg2 = 0 Then

            ' Third placement, only when neither side placement snapped. It uses the target's "b"
            ' colour with a window centred 53 pixels below the target. A target at Top 100, Left
            ' 200 accepts Top 143 to 163 and Left 190 to 210, and snaps the piece to Top 153, Left
            ' 200.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                                ' si un triangle est vide

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                If triangle48_6.Top - ctrl.Top - 53 <= 10 And triangle48_6.Top - ctrl.Top - 53 >= -10 And triangle48_6.Left - ctrl.Left <= 10 And triangle48_6.Left - ctrl.Left >= -10 Then
                                    ' Codes 3 or 4 only, the same set the "b" neighbour lookups
                                    ' accept.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()


                                        ' chiffre2b is paired with chiffre1h in the first row.
                                        chiffre2b = chiffreb

                                        triangle48_6.Top = ctrl.Top + 53

                                        triangle48_6.Left = ctrl.Left

                                        triangle48_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next
                Next

            Next
            '----chiffre des triangles de la deuxieme rangée 
            If trg3 = 1 Then

                ' A control 30 pixels to the left on the same Top supplies its "d" value (codes 1
                ' to 4) into chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                'triangle droit
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle48_6.Left - 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True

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

                ' A control 30 pixels to the right on the same Top supplies its "g" value (codes 1
                ' or 4) into chiffre4g. This placement fills its third row from a side neighbour
                ' rather than from above.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                'triangle gauche
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle48_6.Left + 30 = ctrl3.Left And triangle48_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            '--------------la debut de la rechercher du troisiéme triangle bis-------------
            For h = 1 To 61
                ' Overlap check for the third placement, run whether or not it snapped.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then

                                    triangle48_6.Enabled = True
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    triangle48_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Form for the third placement: the first row pairs chiffre2b with chiffre1h, the
            ' second chiffre3d with chiffre1g, and the third chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim caclul As New calculseul
                caclul.Show()


                If operation = 1 Then
                    caclul.chiffre1.Text = chiffre2b

                    caclul.chiffre2.Text = chiffre1h

                    caclul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2b = 4 and chiffre1h = 7, the form shows 7 - 4.
                    If chiffre2b > chiffre1h Then

                        caclul.chiffre1.Text = chiffre2b

                        caclul.chiffre2.Text = chiffre1h

                    Else
                        caclul.chiffre1.Text = chiffre1h

                        caclul.chiffre2.Text = chiffre2b

                    End If

                    caclul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        caclul.chiffre1.Text = chiffre2b

                        caclul.chiffre2.Text = chiffre1h

                    Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                        caclul.chiffre1.Text = chiffre1h

                        caclul.chiffre2.Text = chiffre2b

                    End If

                    caclul.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        caclul.chiffre1.Text = chiffre2b

                        caclul.chiffre2.Text = chiffre1h

                    Else
                        caclul.chiffre1.Text = chiffre1h

                        caclul.chiffre2.Text = chiffre2b

                    End If

                    caclul.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        caclul.chiffre3.Text = chiffre3d

                        caclul.chiffre4.Text = chiffre1g

                        caclul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            caclul.chiffre3.Text = chiffre3d

                            caclul.chiffre4.Text = chiffre1g

                        Else
                            caclul.chiffre3.Text = chiffre1g

                            caclul.chiffre4.Text = chiffre3d

                        End If

                        caclul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            caclul.chiffre3.Text = chiffre3d

                            caclul.chiffre4.Text = chiffre1g

                        Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                            caclul.chiffre3.Text = chiffre1g

                            caclul.chiffre4.Text = chiffre3d

                        End If

                        caclul.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            caclul.chiffre3.Text = chiffre3d

                            caclul.chiffre4.Text = chiffre1g

                        Else
                            caclul.chiffre3.Text = chiffre1g

                            caclul.chiffre4.Text = chiffre3d

                        End If

                        caclul.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        caclul.chiffre5.Text = chiffre4g

                        caclul.chiffre6.Text = chiffre1d

                        caclul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        ' With chiffre4g = 6 and chiffre1d = 4, the form shows 6 - 4 (or 6 : 4).
                        If chiffre4g > chiffre1d Then

                            caclul.chiffre5.Text = chiffre4g

                            caclul.chiffre6.Text = chiffre1d

                        Else
                            caclul.chiffre5.Text = chiffre1d

                            caclul.chiffre6.Text = chiffre4g

                        End If

                        caclul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            caclul.chiffre5.Text = chiffre4g

                            caclul.chiffre6.Text = chiffre1d

                        Else ' au cas ou le random de vbasic donne a mul 2 pour voir
                            caclul.chiffre5.Text = chiffre1d

                            caclul.chiffre6.Text = chiffre4g

                        End If

                        caclul.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            caclul.chiffre5.Text = chiffre4g

                            caclul.chiffre6.Text = chiffre1d

                        Else
                            caclul.chiffre5.Text = chiffre1d

                            caclul.chiffre6.Text = chiffre4g

                        End If

                        caclul.signe3.Text = ":"

                    End If

                End If

                ' Rows are blanked using trd3 and trh3.
                If trd3 = 0 Then

                    caclul.chiffre3.Text = "/"
                    caclul.chiffre4.Text = "/"
                    caclul.resultat2.Text = "/"
                    caclul.resultat2.Enabled = False

                End If
                If trh3 = 0 Then

                    caclul.chiffre5.Text = "/"
                    caclul.chiffre6.Text = "/"
                    caclul.resultat3.Text = "/"
                    caclul.resultat3.Enabled = False

                End If


                If trd3 = 0 And trh3 = 0 Then

                    caclul.total.Text = "/"
                    caclul.total.Enabled = False

                End If
                ' Multiplier prefixes are gated by trd3 and trh3.
                If chiffremultiple = 1 Then
                    caclul.m1.Text = nombrechiffre & " x"
                    caclul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        caclul.m3.Text = nombrechiffre & " x"
                        caclul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        caclul.m5.Text = nombrechiffre & " x"
                        caclul.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' When no placement snapped, the piece goes back to triangle48_1's position. It is still
        ' enabled here, because every snap that disables it also sets one of these flags.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle48_6.Top = triangle48_1.Top
            triangle48_6.Left = triangle48_1.Left

        End If


        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter goes up once per release that placed the piece, however many neighbours
            ' were found, and compteur shows the new total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
