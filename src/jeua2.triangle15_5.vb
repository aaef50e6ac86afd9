' Handles the drop of the draggable piece triangle15_5 on the form jeua2, either swapping it for
' triangle15_6 on a right click or trying to attach it to a piece already fixed on Panel1. An
' anchor is searched in three ways, in priority order: the piece to the right of an anchor, then
' to its left, then above it. Each candidate and neighbour is checked by setting couleur1 and
' calling couleur_triangle, then testing couleur, while chiffre followed by chiffrage fills
' chiffreg, chiffred or chiffreh. Those values are kept in form-level fields (trg*, trd*, trh*,
' chiffre*), so every call resets them first. A successful anchor opens a calculseul form with the
' digit pairs and the operator chosen by operation, and increments compteurtriangle. Any rejected
' drop sends the piece back to triangle15_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' The result is given only through side effects: the piece's position and Enabled state, a new
    ''' calculseul window, and the counter. Each early Exit Sub skips the counter update and the
    ''' final return to the start position.
    ''' </summary>
    Private Sub triangle15_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_5.MouseUpEvent

        ' e.button follows the control's button codes: 2 for the right button, 1 for the left. A
        ' right click hides this piece and brings triangle15_6 to the front. The placement tests
        ' below do not run on triangle15_5.
        If e.button = 2 Then
            Me.triangle15_5.Visible = False
            Me.triangle15_6.Visible = True
            Me.triangle15_6.BringToFront()
            ' Leaving here skips the flag reset below, so the trg/trd/trh fields keep their values
            ' from the previous drop until the next non-right release.
            Exit Sub

        End If

        If e.button = 1 Then
            ' A left release ends the drag. The placement test that follows runs for any button but
            ' the right one.
            _mouseDown = False


        End If

        ' These flags are shared fields, not locals, so they must be cleared on every drop.
        ' Otherwise a success from an earlier drop would make the later sections think an anchor
        ' was found now. The 1/2/3 suffixes match the three placement cases (right of, left of,
        ' above an anchor).
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These fixed values belong to this piece. chiffre1g is paired with a neighbour touching
        ' its left side, chiffre1d with one on its right side, and chiffre1b with one above or
        ' below it, in the operand pairs shown in calculseul.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 4


        'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE GAUCHE
        For a = 1 To 61

            ' Only names ending in _2, _4 or _6 are tried here, over indices 1 to 61. Each
            ' candidate name triggers a full scan of Panel1.Controls, so the work is 61 × 3 × the
            ' number of controls.
            For b = 2 To 6 Step 2

                ' The name is built from the loop counters, e.g. a = 7, b = 4 gives "triangle7_4".
                ' A name with no matching control simply finds nothing in the scan below.
                triangle = "triangle" & (a) & "_" & (b)

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a piece already fixed in place. Only fixed pieces
                        ' whose Top is above socle1's top by more than one piece height
                        ' (triangle1_1.Height) can serve as the anchor. The neighbour searches
                        ' further down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - Me.triangle1_1.Height) Then


                            ' "triangle" has 8 characters, so Mid from position 9 keeps the index
                            ' suffix. For "triangle7_4" this gives "7_4", and couleur1 becomes
                            ' "coul7_4d". The length 12 just covers any suffix length.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle must run after couleur1 is set, because the test
                            ' below reads couleur, which is what this call leaves behind.
                            Call couleur_triangle()


                            ' The test accepts a drop within 10 px of the spot 30 px right of the
                            ' anchor, on the same row. Example: anchor at Left 100, Top 200 and
                            ' piece at Left 135, Top 195 gives 135 − 130 = 5 and 195 − 200 = −5,
                            ' both within ±10, so it passes.
                            If Me.triangle15_5.Top - ctrl.Top <= 10 And Me.triangle15_5.Top - ctrl.Top >= -10 And (Me.triangle15_5.Left - (ctrl.Left + 30)) <= 10 And (Me.triangle15_5.Left - (ctrl.Left + 30)) >= -10 Then

                                'SI LE TRIANGLE GAUCHE EST BIEN PLACE


                                If couleur = 3 Or couleur = 4 Then


                                    ' Same key as couleur1, but placed in chiffre because
                                    ' chiffrage reads that field. After the call, chiffred holds
                                    ' the anchor's digit for this side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    Call chiffrage()

                                    ' The anchor's value is copied out at once because chiffred is
                                    ' reused by later chiffrage calls.
                                    chiffre2d = chiffred

                                    ' The piece snaps exactly to the anchor's row and 30 px to its
                                    ' right. From here on, the neighbour tests can use exact
                                    ' equality instead of a tolerance. Disabling it marks it as
                                    ' fixed like the other placed pieces.
                                    Me.triangle15_5.Top = ctrl.Top
                                    Me.triangle15_5.Left = ctrl.Left + 30
                                    Me.triangle15_5.Enabled = False
                                    ' The loops keep running after a match. A later anchor that
                                    ' also passes the test would snap the piece again and
                                    ' overwrite chiffre2d.
                                    trg1 = 1


                                Else

                                    ' A colour mismatch sends the piece back to triangle15_2's
                                    ' position and leaves at once, so the counter and the
                                    ' calculation window are skipped. Enabled is not changed on
                                    ' this path.
                                    Me.triangle15_5.Top = Me.triangle15_2.Top
                                    Me.triangle15_5.Left = Me.triangle15_2.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Neighbours are only looked for once the piece has snapped, since they are located from
        ' its final coordinates.
        If trg1 = 1 Then

            'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE DROIT

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & (c) & "_" & (d)

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The "g" suffix selects the neighbour's left side, the side
                                ' facing this piece's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Equality works because the piece was snapped exactly. The match
                                ' is a fixed piece whose Left is this piece's Left + 30, on the
                                ' same Top.
                                If Me.triangle15_5.Left + 30 = ctrl2.Left And Me.triangle15_5.Top = ctrl2.Top Then

                                    'SI LE TRIANGLE DROIT EST BIEN PLACE

                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This value is later paired with chiffre1d in the second
                                        ' row of calculseul.
                                        chiffre3g = chiffreg


                                        trd1 = 1


                                    Else

                                        ' A wrong-colour neighbour undoes the placement already
                                        ' made: the piece goes back to triangle15_2's spot and is
                                        ' re-enabled so it can be dragged again.
                                        Me.triangle15_5.Top = Me.triangle15_2.Top
                                        Me.triangle15_5.Left = Me.triangle15_2.Left
                                        Me.triangle15_5.Enabled = True


                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' SELECTION DU CHIFFRE DU TRIANGLE HAUT


        If trg1 = 1 Then

            'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE HAUT
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & (f) & "_" & (g)

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                Call couleur_triangle()

                                ' The piece matched here sits exactly 53 px lower in the same
                                ' column. Its "h" side is the one read for this pairing.
                                If Me.triangle15_5.Top + 53 = ctrl3.Top And Me.triangle15_5.Left = ctrl3.Left Then

                                    'SI LE TRIANGLE BAS EST BIEN PLACE
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        Call chiffrage()
                                        ' This value is paired with chiffre1b in the third row of
                                        ' calculseul.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        Me.triangle15_5.Top = Me.triangle15_2.Top
                                        Me.triangle15_5.Left = Me.triangle15_2.Left
                                        Me.triangle15_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If

        'TEST LES TIRIANGLES GRIS 

        For h = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are checked here, the names the neighbour and anchor
            ' searches never look at. Any fixed one of them at exactly this piece's position means
            ' the spot is taken.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & (h) & "_" & (i)

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' triangle15_5 itself has an odd suffix and, once snapped, is disabled
                            ' at its own position. The name check keeps it from counting as a
                            ' collision with itself.
                            If Me.triangle15_5.Top = ctrl4.Top And Me.triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then
                                'LES TRIANGLES S'ENCRAGENT
                                Me.triangle15_5.Enabled = True
                                ' On a collision the piece is returned to triangle15_2's spot and
                                ' left enabled, even if it had already been snapped and disabled
                                ' above.
                                Me.triangle15_5.Top = Me.triangle15_2.Top
                                Me.triangle15_5.Left = Me.triangle15_2.Left
                                Me.triangle15_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This only runs when the anchor was accepted and no collision sent the piece back.
        If trg1 = 1 Then

            'AFFICHAGE DES CHIFFRES

            Dim calcul As New calculseul
            ' The window is shown first and filled afterwards. Each drop that passes opens a new
            ' calculseul instance.
            calcul.Show()

            ' operation chooses the operator: 1 gives "+", 2 gives "-", 3 gives "x", 4 gives ":".
            ' Any other value leaves the first row's operands and sign unset.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" and ":" the larger value goes first, so the first operand is never the
                ' smaller one. Example: chiffre2d = 3 and chiffre1g = 5 displays 5 - 3.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Reseeding from the system timer before Rnd gives a different order across runs.
                Randomize()

                ' Rnd is in [0, 1), so 2 * Rnd + 1 is in [1, 3) and Int gives 1 or 2 with about
                ' equal odds. Example: Rnd = 0.7 gives 2.4, then 2, so the operands are swapped.
                mul = Int((2 * Rnd()) + 1)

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

                calcul.signe1.Text = ":"

            End If
            ' The second row is filled only when a right-hand neighbour was accepted. Otherwise it
            ' is blanked further down.
            If trd1 = 1 Then

                If operation = 1 Then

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

                    mul = Int((2 * Rnd()) + 1)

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


            If trh1 = 1 Then

                If operation = 1 Then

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

                    mul = Int((2 * Rnd()) + 1)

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

            'ON CACHE LES CHIFFRES SI LE TRIANGLE RESTE VIDE

            If trd1 = 0 Then

                ' Without that neighbour, the second row shows "/" and its answer box is disabled
                ' so nothing can be entered there.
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

            ' With neither neighbour there is only one calculation, so the total box is blanked
            ' and disabled too.
            If trd1 = 0 And trh1 = 0 Then


                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            'TABLE DE MULTIPLICATION

            If chiffremultiple = 1 Then

                ' In multiplication-table mode, each filled operand row gets nombrechiffre
                ' followed by " x" as a prefix. Rows left empty get no prefix.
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

        ' SELECTION DU CHIFFRE DU TRIANGLE DROIT

        If trg1 = 0 Then

            'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE GAUCHE
            For a = 1 To 61

                ' The second case only runs when the first one found no anchor. It tries the piece
                ' to the left of an anchor.
                For b = 2 To 6 Step 2

                    triangle = "triangle" & (a) & "_" & (b)

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - Me.triangle1_1.Height) Then


                                ' The anchor's "g" side is read here because the piece now touches
                                ' the anchor's left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()


                                ' The target is 30 px left of the anchor on the same row. Example:
                                ' anchor at Left 100 and piece at Left 65 gives 65 − 70 = −5,
                                ' which is within the ±10 tolerance.
                                If Me.triangle15_5.Top - ctrl.Top <= 10 And Me.triangle15_5.Top - ctrl.Top >= -10 And Me.triangle15_5.Left - (ctrl.Left - 30) <= 10 And Me.triangle15_5.Left - (ctrl.Left - 30) >= -10 Then

                                    'SI LE TRIANGLE GAUCHE EST BIEN PLACE


                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()

                                        ' The anchor's left value is paired below with this
                                        ' piece's right value, chiffre1d.
                                        chiffre2g = chiffreg

                                        Me.triangle15_5.Top = ctrl.Top
                                        ' The piece snaps exactly 30 px left of the anchor.
                                        Me.triangle15_5.Left = ctrl.Left - 30
                                        Me.triangle15_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared field that is set only on this path
                                        ' of the handler. It is not reset at the start.
                                        gauche = 1

                                    Else

                                        Me.triangle15_5.Top = Me.triangle15_2.Top
                                        Me.triangle15_5.Left = Me.triangle15_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            If trg2 = 1 Then

                'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE DROIT

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & (c) & "_" & (d)

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    ' The neighbour being tested lies on the side away from the
                                    ' anchor, 30 px further left, so its "d" side is read.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' The match is a fixed piece exactly 30 px left of the snapped
                                    ' piece, on the same row.
                                    If Me.triangle15_5.Left - 30 = ctrl2.Left And Me.triangle15_5.Top = ctrl2.Top Then

                                        'SI LE TRIANGLE DROIT EST BIEN PLACE


                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' This value is paired with chiffre1g in the second
                                            ' row, because the neighbour touches this piece's left
                                            ' side.
                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else

                                            Me.triangle15_5.Top = Me.triangle15_2.Top
                                            Me.triangle15_5.Left = Me.triangle15_2.Left
                                            Me.triangle15_5.Enabled = True


                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' SELECTION DU CHIFFRE DU TRIANGLE HAUT


            If trg2 = 1 Then

                'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE HAUT


                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & (f) & "_" & (g)

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    Call couleur_triangle()

                                    ' As in the first case, the match is a fixed piece exactly 53
                                    ' px below, in the same column, compared through its "h" side.
                                    If (Me.triangle15_5.Top + 53) = ctrl3.Top And Me.triangle15_5.Left = ctrl3.Left Then

                                        'SI LE TRIANGLE BAS EST BIEN PLACE

                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1


                                        Else


                                            Me.triangle15_5.Top = Me.triangle15_2.Top
                                            Me.triangle15_5.Left = Me.triangle15_2.Left
                                            Me.triangle15_5.Enabled = True


                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next

                Next

            End If

            'TEST LES TIRIANGLES GRIS 

            For h = 1 To 61
                ' This is the same collision test with odd-suffixed fixed pieces at this exact
                ' spot, now applied to the left-of-anchor placement.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If Me.triangle15_5.Top = ctrl4.Top And Me.triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then

                                    'LES TRIANGLES S'ENCRAGENT

                                    Me.triangle15_5.Enabled = True
                                    Me.triangle15_5.Top = Me.triangle15_2.Top
                                    Me.triangle15_5.Left = Me.triangle15_2.Left
                                    Me.triangle15_5.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next

            Next

            ' The display mirrors the first case, with the pairs changed: anchor chiffre2g with
            ' chiffre1d, neighbour chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then

                'AFFICHAGE DES CHIFFRES

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"

                    'SELECTION DE L'OPERATION

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else

                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"


                ElseIf operation = 3 Then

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


                ' The second row is filled only when the left neighbour was accepted.
                If trd2 = 1 Then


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

                        mul = Int((2 * Rnd()) + 1)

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


                If trh2 = 1 Then


                    If operation = 1 Then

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

                        mul = Int((2 * Rnd()) + 1)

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


                ' Rows with no accepted neighbour are blanked and their answer boxes disabled,
                ' just as in the first case.
                If trd2 = 0 Then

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

                If trd2 = 0 And trh2 = 0 Then


                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                'TABLE DE MULTIPLICATION

                If chiffremultiple = 1 Then

                    ' The multiplication-table prefixes are added only to the rows that are
                    ' filled.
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

        End If


        ' SELECTION DU CHIFFRE DU TRIANGLE BAS

        If trg1 = 0 And trg2 = 0 Then
            'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE GAUCHE
            For a = 1 To 61

                ' The third case runs only when neither side placement found an anchor. It tries
                ' the piece placed above an anchor.
                For b = 2 To 6 Step 2

                    triangle = "triangle" & (a) & "_" & (b)

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - Me.triangle1_1.Height) Then


                                ' The anchor's "h" side is read because this piece rests on its
                                ' top.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                Call couleur_triangle()


                                ' This checks whether the piece's Top is within 10 px of 53 px
                                ' above the anchor, in the same column. Example: anchor Top 300
                                ' and piece Top 245 gives 245 − 300 + 53 = −2, so it passes.
                                If Me.triangle15_5.Top - ctrl.Top + 53 <= 10 And Me.triangle15_5.Top - ctrl.Top + 53 >= -10 And Me.triangle15_5.Left - ctrl.Left <= 10 And Me.triangle15_5.Left - ctrl.Left >= -10 Then

                                    'SI LE TRIANGLE HAUT EST BIEN PLACE


                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        Call chiffrage()

                                        chiffre2h = chiffreh

                                        ' The piece snaps exactly 53 px above the anchor and is
                                        ' disabled, which fixes it in place.
                                        Me.triangle15_5.Top = ctrl.Top - 53
                                        Me.triangle15_5.Left = ctrl.Left
                                        Me.triangle15_5.Enabled = False
                                        ' trg3 gates the neighbour searches, the display and the
                                        ' counter for this case.
                                        trg3 = 1


                                    Else

                                        Me.triangle15_5.Top = Me.triangle15_2.Top
                                        Me.triangle15_5.Left = Me.triangle15_2.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            If trg3 = 1 Then

                'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE DROIT

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & (c) & "_" & (d)

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' The neighbour exactly 30 px to the left on the same row is
                                    ' compared through its "d" side.
                                    If Me.triangle15_5.Left - 30 = ctrl2.Left And Me.triangle15_5.Top = ctrl2.Top Then

                                        'SI LE TRIANGLE DROIT EST BIEN PLACE

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' This is paired with chiffre1g in the second row of
                                            ' the display.
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else

                                            Me.triangle15_5.Top = Me.triangle15_2.Top
                                            Me.triangle15_5.Left = Me.triangle15_2.Left
                                            Me.triangle15_5.Enabled = True


                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' SELECTION DU CHIFFRE DU TRIANGLE HAUT


            If trg3 = 1 Then


                'BOUCLE POUR SAVOIR OU SE TROUVE LE TRIANGLE HAUT
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & (f) & "_" & (g)

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    ' Here the candidate is the fixed piece exactly 30 px to the
                                    ' right on the same row, compared through its "g" side.
                                    If (Me.triangle15_5.Left + 30) = ctrl3.Left And Me.triangle15_5.Top = ctrl3.Top Then

                                        'SI LE TRIANGLE BAS EST BIEN PLACE

                                        If couleur = 2 Or couleur = 4 Then


                                            ' chiffre is built from triangle2 here, not from the
                                            ' triangle3 name being tested in this loop.
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            Call chiffrage()
                                            chiffre3g = chiffreg

                                            ' This branch sets trd3, the same flag as the
                                            ' left-neighbour branch, so either neighbour fills the
                                            ' second row.
                                            trd3 = 1


                                        Else

                                            Me.triangle15_5.Top = Me.triangle15_2.Top
                                            Me.triangle15_5.Left = Me.triangle15_2.Left
                                            Me.triangle15_5.Enabled = True


                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If

            'TEST LES TIRIANGLES GRIS 

            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & (h) & "_" & (i)

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                ' The same collision check against odd-suffixed fixed pieces
                                ' applies to the above-anchor placement.
                                If Me.triangle15_5.Top = ctrl4.Top And Me.triangle15_5.Left = ctrl4.Left And ctrl4.Name <> "triangle15_5" Then


                                    'LES TRIANGLES S'ENCRAGENT

                                    Me.triangle15_5.Enabled = True
                                    Me.triangle15_5.Top = Me.triangle15_2.Top
                                    Me.triangle15_5.Left = Me.triangle15_2.Left
                                    Me.triangle15_5.Enabled = True

                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next

            Next

            ' The display for this case pairs the anchor's chiffre2h with chiffre1b in the first
            ' row.
            If trg3 = 1 Then

                'AFFICHAGE DES CHIFFRES

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b

                    calcul.signe1.Text = "+"


                    'SELECTION DE L'OPERATION

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b


                    Else

                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then


                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else

                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "x"


                ElseIf operation = 4 Then


                    If chiffre2h > chiffre1b Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else

                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = ":"

                End If

                If trd3 = 1 Then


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

                        mul = Int((2 * Rnd()) + 1)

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

                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        calcul.signe3.Text = "+"


                        'SELECTION DE L'OPERATION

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

                        mul = Int((2 * Rnd()) + 1)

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


                ' Rows whose flag stayed 0 show "/" and get disabled answer boxes, as in the other
                ' two cases.
                If trd3 = 0 Then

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

                ' When both flags are 0, the total box is blanked too, since only the first row
                ' holds a calculation.
                If trd3 = 0 And trh3 = 0 Then


                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If


                'TABLE DE MULTIPLICATION

                If chiffremultiple = 1 Then

                    ' The multiplication-table prefixes are written only on rows whose flag is 1.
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


        'AFFICHAGE DU COMPTEUR

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter grows by one for each drop accepted on an anchor in any of the three
            ' cases. Rejected drops leave through Exit Sub before reaching this point.
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is assigned straight to Text, so it relies on Visual Basic's
            ' implicit conversion to a string.
            compteur.Text = compteurtriangle

        End If

        ' When no anchor accepted the piece, it goes back to triangle15_2's position. Its Enabled
        ' state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            Me.triangle15_5.Top = Me.triangle15_2.Top

            Me.triangle15_5.Left = Me.triangle15_2.Left

        End If


    End Sub
End Class
