' Handles releases of the piece triangle18_3 inside Panel1 and turns an accepted drop into a
' calculseul window. On a left release it looks for a placed even-suffixed triangle to attach to.
' It tries right of it, then left of it, then above it, and snaps the piece within ±10 pixels when
' the touching edge's couleur value is accepted. It then checks the exact neighbouring slots for
' more touching edges, and rejects the spot if a placed odd-suffixed piece already sits there. It
' fills the window with one to three operand pairs laid out by operation. Names and results pass
' to couleur_triangle and chiffrage through shared fields (couleur1/couleur,
' chiffre/chiffred/chiffreg/chiffreh), so each name is assigned before its call.
Partial Public Class jeua3
    Inherits Form

    'FONCTIONNEMENT TRIANGLE18
    Private Sub triangle18_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_3.MouseUpEvent
        ' Handles every mouse release on triangle18_3. After a left release it tries three
        ' placements in turn (right of a placed piece, left of one, above one), checks the other
        ' neighbours, opens a calculation window and counts the triangle. On any refusal it sends
        ' the triangle back to triangle18_2's position.
        If e.button = 2 Then
            ' A right-click swaps this piece for triangle18_4 in front of it. The placement checks
            ' below do not run for triangle18_3 on the same release.
            triangle18_3.Visible = False
            triangle18_4.Visible = True
            triangle18_4.BringToFront() 'Le triangle18_4 passe devant
            ' On this path _mouseDown is left as it was, and triangle18_3 keeps its current
            ' position.
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release of any button other than 1 or 2 still
        ' runs every placement check below without touching that flag.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'DEBUT DU CODE TRIANGLE18_3-----------------------------------------------------------------------
        trg1 = 0
        ' The flags are cleared on each release because they are fields kept between calls. trgN
        ' records that placement N snapped the piece, trdN that a side neighbour matched, trhN
        ' that a lower neighbour matched, and later blocks test only these values.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this piece's own edge values for the left, right and bottom edges. In the
        ' window, chiffre1g is paired with a right-hand neighbour's d value, chiffre1d with a g
        ' value, and chiffre1b with an h value.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1b = 9

        'VERIFICATION SI LE PLACEMENT DU TRIANGLE18_3 ET INSERTION CHIFFRE
        For a = 1 To 61
            ' Candidate anchors are the names triangle1_2 through triangle61_6 with suffix 2, 4 or
            ' 6, which is 183 names. For each name the whole of Panel1.Controls is scanned, so the
            ' work grows with both counts.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, because this handler
                        ' disables the piece once it snaps. An anchor must also sit higher than
                        ' socle1.Top minus one triangle1_1 height.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight letters of "triangle" and
                            ' takes the rest, since 12 is longer than any suffix here. For
                            ' example, "triangle18_2" gives "18_2", so couleur1 becomes
                            ' "coul18_2d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle takes no argument, so the name reaches it through
                            ' couleur1, which must be assigned first. The resulting couleur is
                            ' read on the next lines.
                            couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                            ' The piece must land within 10 pixels of the slot 30 pixels right of
                            ' the anchor. Example: anchor at Left 100, Top 200, and the piece
                            ' dropped at Left 135, Top 195. Then 135 − 130 = 5 and 195 − 200 = −5,
                            ' so it snaps to Left 130, Top 200. At Left 145 the gap of 15 rejects
                            ' it.
                            If triangle18_3.Top - ctrl.Top <= 10 And triangle18_3.Top - ctrl.Top >= -10 _
                            And triangle18_3.Left - (ctrl.Left + 30) <= 10 And triangle18_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' For the anchor's d edge, only couleur 1 or 4 is accepted. Any
                                ' other value rejects the drop outright, even though the position
                                ' matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also works through a shared field: chiffre holds
                                    ' the name and chiffred holds the result, which is copied at
                                    ' once because later calls reuse it.
                                    chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffred
                                    chiffre2d = chiffred
                                    triangle18_3.Top = ctrl.Top
                                    triangle18_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. It also pins its exact
                                    ' coordinates, which the exact-equality neighbour checks below
                                    ' depend on.
                                    triangle18_3.Enabled = False
                                    ' The loops keep scanning after a match. A later anchor that
                                    ' also lies within tolerance moves the piece again and
                                    ' overwrites chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On refusal the piece takes triangle18_2's Top and Left and
                                    ' the handler ends, so no window opens and the counter is not
                                    ' touched.
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'CONTROLE SI LES TRIANGLES A GAUCHE SONT COULORES CORRECTEMENT POUR EFFECTER L'OPERATION
        If trg1 = 1 Then
            ' Looks for a placed even-suffixed triangle directly to the right of the snapped
            ' piece, whose g edge touches this piece's d edge.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, the neighbour checks do not apply the
                            ' socle1 height limit.
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                                ' Exact equality is used here because the piece has just been
                                ' snapped. Example: a piece at Left 130, Top 200 matches a
                                ' neighbour at Left 160, Top 200 only.
                                If triangle18_3.Left + 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then
                                    ' A neighbour's g edge is accepted with couleur 2 or 4. A
                                    ' mismatch undoes the placement instead of just skipping that
                                    ' row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffreg
                                        ' chiffre3g becomes the first operand candidate of row
                                        ' two, paired with chiffre1d, which is 3.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so this refusal
                                        ' re-enables it before sending it back, which lets it be
                                        ' dragged again.
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        triangle18_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'CONTROLE SI LES TRIANGLES CENTRAL SONT COLORES CORRECTEMENT POUR EFFECTER L'OPERATION
        If trg1 = 1 Then
            ' Looks for a placed even-suffixed triangle 53 pixels directly below the snapped
            ' piece, whose h edge meets this piece's bottom edge.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                                ' Example: a piece at Top 200, Left 130 matches only a control at
                                ' Top 253, Left 130.
                                If triangle18_3.Top + 53 = ctrl3.Top And triangle18_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffreh
                                        ' chiffre4h feeds row three together with chiffre1b, which
                                        ' is 9.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        triangle18_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'VERFICATION DES EMPLACEMENTS RESTANTS POUR EFFECTUER L'OPERATION

        For h = 1 To 61
            ' Scans the odd-suffixed names triangle1_1 through triangle61_5. A placed one at
            ' exactly the piece's spot means the slot is taken. This runs even when no placement
            ' matched, in which case it compares against the unmoved drop position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The piece's own name is excluded because triangle18_3 is itself in
                            ' this odd-suffixed set and is disabled after snapping.
                            If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then
                                ' Taking the exit here skips the window and the counter, even
                                ' though trg1 may already be 1.
                                triangle18_3.Enabled = True
                                triangle18_3.Top = triangle18_2.Top
                                triangle18_3.Left = triangle18_2.Left
                                triangle18_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'SI LE TRIANGLE A GAUCHE EST BIEN LE TRIANGLE18 EFFECTUER L'OPPERATION ET INSERTION DANS LE FORMULAIRE
        If trg1 = 1 Then
            ' Each accepted drop opens a new calculseul. Fields are filled after Show, so the
            ' window appears first and its labels then update.
            Dim form2 = New calculseul
            form2.Show()

            ' The value of operation decides which sign is shown and how the operands are ordered.
            ' A value outside 1 to 4 leaves row one's operands and sign unset.
            If operation = 1 Then
                form2.chiffre1.Text = chiffre2d
                form2.chiffre2.Text = chiffre1g
                form2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. Example: chiffre2d 4 against chiffre1g
                ' 9 shows 9 − 4. When the two are equal, the else branch runs and chiffre1g goes
                ' first.
                If chiffre2d > chiffre1g Then
                    form2.chiffre1.Text = chiffre2d
                    form2.chiffre2.Text = chiffre1g
                Else
                    form2.chiffre1.Text = chiffre1g
                    form2.chiffre2.Text = chiffre2d
                End If
                form2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int gives only 1 or 2.
                Randomize()
                mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                ' With mul 1 the neighbour's value goes first, and with mul 2 this piece's own
                ' value goes first. The product does not depend on the order.
                If mul = 1 Then
                    form2.chiffre1.Text = chiffre2d
                    form2.chiffre2.Text = chiffre1g
                Else
                    form2.chiffre1.Text = chiffre1g
                    form2.chiffre2.Text = chiffre2d
                End If
                form2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    form2.chiffre1.Text = chiffre2d
                    form2.chiffre2.Text = chiffre1g
                Else
                    form2.chiffre1.Text = chiffre1g
                    form2.chiffre2.Text = chiffre2d
                End If
                form2.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand neighbour matched. Its pair is that
            ' neighbour's g value and this piece's d value.
            If trd1 = 1 Then
                If operation = 1 Then
                    form2.chiffre3.Text = chiffre3g
                    form2.chiffre4.Text = chiffre1d
                    form2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form2.chiffre3.Text = chiffre3g
                        form2.chiffre4.Text = chiffre1d
                    Else
                        form2.chiffre3.Text = chiffre1d
                        form2.chiffre4.Text = chiffre3g
                    End If
                    form2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                    If mul = 1 Then
                        form2.chiffre3.Text = chiffre3g
                        form2.chiffre4.Text = chiffre1d
                    Else
                        form2.chiffre3.Text = chiffre1d
                        form2.chiffre4.Text = chiffre3g
                    End If
                    form2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form2.chiffre3.Text = chiffre3g
                        form2.chiffre4.Text = chiffre1d
                    Else
                        form2.chiffre3.Text = chiffre1d
                        form2.chiffre4.Text = chiffre3g
                    End If
                    form2.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only when the lower neighbour matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    form2.chiffre5.Text = chiffre4h
                    form2.chiffre6.Text = chiffre1b
                    form2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form2.chiffre5.Text = chiffre4h
                        form2.chiffre6.Text = chiffre1b
                    Else
                        form2.chiffre5.Text = chiffre1b
                        form2.chiffre6.Text = chiffre4h
                    End If
                    form2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                    If mul = 1 Then
                        form2.chiffre5.Text = chiffre4h
                        form2.chiffre6.Text = chiffre1b
                    Else
                        form2.chiffre5.Text = chiffre1b
                        form2.chiffre6.Text = chiffre4h
                    End If
                    form2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        form2.chiffre5.Text = chiffre4h
                        form2.chiffre6.Text = chiffre1b
                    Else
                        form2.chiffre5.Text = chiffre1b
                        form2.chiffre6.Text = chiffre4h
                    End If
                    form2.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in every field, and its result box is disabled so
            ' it cannot be filled in.
            If trd1 = 0 Then
                form2.chiffre3.Text = "/"
                form2.chiffre4.Text = "/"
                form2.resultat2.Text = "/"
                form2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                form2.chiffre5.Text = "/"
                form2.chiffre6.Text = "/"
                form2.resultat3.Text = "/"
                form2.resultat3.Enabled = False
            End If

            ' When only row one is active, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                form2.total.Text = "/"
                form2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row gets a prefix made of nombrechiffre
            ' followed by " x". Rows two and three get it only if their neighbour matched.
            If chiffremultiple = 1 Then
                form2.m1.Text = nombrechiffre & " x"
                form2.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    form2.m3.Text = nombrechiffre & " x"
                    form2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form2.m5.Text = nombrechiffre & " x"
                    form2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        'DEBUT DU CODE TRG2 = 1 ==================================================================================
        'CODE COMPLET DES TRIANGLES A GAUCHE POUR EFFECTUER L'OPERATION
        If trg1 = 0 Then
            ' Second placement, tried only when the first did not snap. The piece attaches to the
            ' left of an anchor, touching the anchor's g edge with its own d edge.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                                ' Example: anchor at Left 100, Top 200, so the target is Left 70.
                                ' A drop at Left 62 gives 62 − 70 = −8, which is within tolerance,
                                ' so the piece snaps to Left 70.
                                If triangle18_3.Top - ctrl.Top <= 10 And triangle18_3.Top - ctrl.Top >= -10 _
                                    And triangle18_3.Left - (ctrl.Left - 30) <= 10 And triangle18_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffreg
                                        chiffre2g = chiffreg
                                        triangle18_3.Top = ctrl.Top
                                        triangle18_3.Left = ctrl.Left - 30
                                        triangle18_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch, and this method never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'CONTROLE SI LES TRIANGLES A GAUCHE SONT CORRECTEMENT COLORES POUR EFFECTUER L'OPERATION
            If trg2 = 1 Then
                ' With the piece attached to the left of its anchor, the free side is now on its
                ' left. The neighbour's d edge is read and paired with this piece's g edge.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                                    ' Example: a piece snapped at Left 70, Top 200 matches a
                                    ' neighbour at Left 40, Top 200.
                                    If triangle18_3.Left - 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffred
                                            ' chiffre3d goes to row two of form3 with chiffre1g,
                                            ' which is 9.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'CONTROLE SI LES TRIANGLES CENTRAL SONT CORRECTEMENT COLORES POUR EFFECTUER L'OPERATION
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                                    ' The lower-neighbour check is identical to the first
                                    ' placement's: 53 pixels below, same Left, h edge with couleur
                                    ' 3 or 4.
                                    If triangle18_3.Top + 53 = ctrl3.Top And triangle18_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffreh
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'VERIFICATION DES EMPLACEMENTS RESTANTS POUR EFFECTUER L'OPERATION

            For h = 1 To 61
                ' The same occupied-slot test as before, repeated after the second placement has
                ' moved the piece.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then
                                    triangle18_3.Enabled = True
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    triangle18_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'SI LE TRIANGLE A GAUCHE EST BIEN LE TRIANGLE 18 EFFECTUER L'OPERATION ET INTRODUCTION DANS LE FORMULAIRE
            If trg2 = 1 Then
                ' form3 mirrors form2, with the sides swapped. Row one pairs the anchor's g value
                ' with chiffre1d, and row two pairs the left neighbour's d value with chiffre1g.
                Dim form3 = New calculseul
                form3.Show()
                If operation = 1 Then
                    form3.chiffre1.Text = chiffre2g
                    form3.chiffre2.Text = chiffre1d
                    form3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 7 against chiffre1d 3 shows 7 − 3. With chiffre2g 2 it
                    ' shows 3 − 2.
                    If chiffre2g > chiffre1d Then
                        form3.chiffre1.Text = chiffre2g
                        form3.chiffre2.Text = chiffre1d
                    Else
                        form3.chiffre1.Text = chiffre1d
                        form3.chiffre2.Text = chiffre2g
                    End If
                    form3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                    If mul = 1 Then
                        form3.chiffre1.Text = chiffre2g
                        form3.chiffre2.Text = chiffre1d
                    Else
                        form3.chiffre1.Text = chiffre1d
                        form3.chiffre2.Text = chiffre2g
                    End If
                    form3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form3.chiffre1.Text = chiffre2g
                        form3.chiffre2.Text = chiffre1d
                    Else
                        form3.chiffre1.Text = chiffre1d
                        form3.chiffre2.Text = chiffre2g
                    End If
                    form3.signe1.Text = ":"
                End If

                ' Row two is filled only when the left-hand neighbour was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        form3.chiffre3.Text = chiffre3d
                        form3.chiffre4.Text = chiffre1g
                        form3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                        If mul = 1 Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form3.chiffre3.Text = chiffre3d
                            form3.chiffre4.Text = chiffre1g
                        Else
                            form3.chiffre3.Text = chiffre1g
                            form3.chiffre4.Text = chiffre3d
                        End If
                        form3.signe2.Text = ":"
                    End If
                End If
                ' Row three takes the lower neighbour's h value against chiffre1b, as in form2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        form3.chiffre5.Text = chiffre4h
                        form3.chiffre6.Text = chiffre1b
                        form3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                        If mul = 1 Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form3.chiffre5.Text = chiffre4h
                            form3.chiffre6.Text = chiffre1b
                        Else
                            form3.chiffre5.Text = chiffre1b
                            form3.chiffre6.Text = chiffre4h
                        End If
                        form3.signe3.Text = ":"
                    End If
                End If

                ' Rows with no matching neighbour are shown as "/" and disabled, as in form2.
                If trd2 = 0 Then
                    form3.chiffre3.Text = "/"
                    form3.chiffre4.Text = "/"
                    form3.resultat2.Text = "/"
                    form3.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    form3.chiffre5.Text = "/"
                    form3.chiffre6.Text = "/"
                    form3.resultat3.Text = "/"
                    form3.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    form3.total.Text = "/"
                    form3.total.Enabled = False
                End If

                ' The prefix labels follow the same rule as in form2, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    form3.m1.Text = nombrechiffre & " x"
                    form3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form3.m3.Text = nombrechiffre & " x"
                        form3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form3.m5.Text = nombrechiffre & " x"
                        form3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'DEBUT DE CODE DU TRG3 =================================================================================================================================
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement snapped. The piece sits 53
            ' pixels above an anchor, with the anchor's h edge under this piece's bottom edge.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                                ' Adding 53 measures the gap from the slot above the anchor.
                                ' Example: anchor at Top 253, Left 100, and a drop at Top 205,
                                ' Left 104. Then 205 − 253 + 53 = 5 and 104 − 100 = 4, so the
                                ' piece snaps to Top 200, Left 100.
                                If triangle18_3.Top - ctrl.Top + 53 <= 10 And triangle18_3.Top - ctrl.Top + 53 >= -10 _
                                And triangle18_3.Left - ctrl.Left <= 10 And triangle18_3.Left - ctrl.Left >= -10 Then
                                    ' For an h edge, only couleur 3 or 4 is accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffreh
                                        chiffre2h = chiffreh
                                        triangle18_3.Top = ctrl.Top - 53
                                        triangle18_3.Left = ctrl.Left
                                        triangle18_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_3.Top = triangle18_2.Top
                                        triangle18_3.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'CONTROLE SI LES TRIANGLES A GAUCHE SONT CORRECTEMENT COLORES POUR EFFECTUER L'OPERATION
            If trg3 = 1 Then
                ' Checks a neighbour exactly 30 pixels to the left, reading its d edge, with
                ' couleur 1 or 4 required.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                                    If triangle18_3.Left - 30 = ctrl2.Left And triangle18_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffred
                                            ' chiffre3d is what row two of form4 reads.
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'CONTROLE SI LES TRIANGLES CENTRAL SONT CORRECTEMENT COLORES POUR EFFECTUER L'OPERATION
            If trg3 = 1 Then
                ' Checks a neighbour exactly 30 pixels to the right, reading its g edge, with
                ' couleur 2 or 4 required. A match also sets trd3 and stores chiffre3g.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle() 'Appel de la sub couleur_triangle pour obtenir la valeur couleur
                                    ' Example: a piece at Left 100, Top 200 matches a neighbour at
                                    ' Left 130, Top 200.
                                    If triangle18_3.Left + 30 = ctrl3.Left And triangle18_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage() 'Appel de la sub chiffrage pour obtenir la valeur chiffreg
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle18_3.Top = triangle18_2.Top
                                            triangle18_3.Left = triangle18_2.Left
                                            triangle18_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'VERIFICATION DES EMPLACEMENTS RESTANTS POUR EFFECTUER L'OPERATION
            For h = 1 To 61
                ' The occupied-slot test again, now for the position above the anchor.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle18_3.Top = ctrl4.Top And triangle18_3.Left = ctrl4.Left And ctrl4.Name <> "triangle18_3" Then
                                    triangle18_3.Enabled = True
                                    triangle18_3.Top = triangle18_2.Top
                                    triangle18_3.Left = triangle18_2.Left
                                    triangle18_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'SI LE TRIANGLE A GAUCHE EST BIEN LE TRIANGLE18 EFFECUER L'OPERATION ET INTRODUCTION DANS LE FORMULAIRE
            If trg3 = 1 Then
                ' form4 pairs the anchor's h value, chiffre2h, with chiffre1b in row one.
                Dim form4 = New calculseul
                form4.Show()
                If operation = 1 Then
                    form4.chiffre1.Text = chiffre2h
                    form4.chiffre2.Text = chiffre1b
                    form4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h 5 against chiffre1b 9 shows 9 − 5.
                    If chiffre2h > chiffre1b Then
                        form4.chiffre1.Text = chiffre2h
                        form4.chiffre2.Text = chiffre1b
                    Else
                        form4.chiffre1.Text = chiffre1b
                        form4.chiffre2.Text = chiffre2h
                    End If
                    form4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                    If mul = 1 Then
                        form4.chiffre1.Text = chiffre2h
                        form4.chiffre2.Text = chiffre1b
                    Else
                        form4.chiffre1.Text = chiffre1b
                        form4.chiffre2.Text = chiffre2h
                    End If
                    form4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        form4.chiffre1.Text = chiffre2h
                        form4.chiffre2.Text = chiffre1b
                    Else
                        form4.chiffre1.Text = chiffre1b
                        form4.chiffre2.Text = chiffre2h
                    End If
                    form4.signe1.Text = ":"
                End If

                ' Row two of form4 uses chiffre3d against chiffre1g whenever trd3 is 1, whichever
                ' side check set it.
                If trd3 = 1 Then
                    If operation = 1 Then
                        form4.chiffre3.Text = chiffre3d
                        form4.chiffre4.Text = chiffre1g
                        form4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form4.chiffre3.Text = chiffre3d
                            form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g
                            form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                        If mul = 1 Then
                            form4.chiffre3.Text = chiffre3d
                            form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g
                            form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form4.chiffre3.Text = chiffre3d
                            form4.chiffre4.Text = chiffre1g
                        Else
                            form4.chiffre3.Text = chiffre1g
                            form4.chiffre4.Text = chiffre3d
                        End If
                        form4.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        form4.chiffre5.Text = chiffre4h
                        form4.chiffre6.Text = chiffre1b
                        form4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form4.chiffre5.Text = chiffre4h
                            form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b
                            form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) 'nombre au hasard entre 1 et 2
                        If mul = 1 Then
                            form4.chiffre5.Text = chiffre4h
                            form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b
                            form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form4.chiffre5.Text = chiffre4h
                            form4.chiffre6.Text = chiffre1b
                        Else
                            form4.chiffre5.Text = chiffre1b
                            form4.chiffre6.Text = chiffre4h
                        End If
                        form4.signe3.Text = ":"
                    End If
                End If

                ' Rows two and three show "/" and are disabled whenever trd3 or trh3 is 0.
                If trd3 = 0 Then
                    form4.chiffre3.Text = "/"
                    form4.chiffre4.Text = "/"
                    form4.resultat2.Text = "/"
                    form4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    form4.chiffre5.Text = "/"
                    form4.chiffre6.Text = "/"
                    form4.resultat3.Text = "/"
                    form4.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    form4.total.Text = "/"
                    form4.total.Enabled = False
                End If

                ' The prefix labels follow the same rule as in the other two windows.
                If chiffremultiple = 1 Then
                    form4.m1.Text = nombrechiffre & " x"
                    form4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form4.m3.Text = nombrechiffre & " x"
                        form4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form4.m5.Text = nombrechiffre & " x"
                        form4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'COMPTE DES TRIANGLES
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Every refusal path has already left the handler, so the count rises only for a
            ' placement that opened a calculation window. compteur shows the new total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No placement matched: the triangle returns to triangle18_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_3.Top = triangle18_2.Top
            triangle18_3.Left = triangle18_2.Left
        End If

    End Sub

End Class
