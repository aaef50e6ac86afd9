' Handles the mouse release of the movable triangle piece triangle47_5. A right-click swaps it for
' triangle47_6; any other release tries to dock it against a fixed, disabled piece. Three
' placements are tried in turn: the fixed piece on its left, on its right, or below it. The first
' that succeeds locks the piece, and exact-offset searches then look for more fixed neighbours on
' its other faces. Face colours and numbers come from the shared fields couleur, chiffred,
' chiffreg and chiffreh, read right after couleur_triangle or chiffrage runs on a name built from
' the neighbour's suffix. A successful drop opens a calculseul form with one row per touching pair
' of faces and adds to compteurtriangle; a rejected colour, an overlap, or no match at all sends
' the piece back to the position of triangle47_2.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle47_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_5.MouseUpEvent
        ' A right-click hides this piece and shows triangle47_6 in its place. The handler leaves
        ' here, so the snapping below does not run for the now hidden triangle47_5.
        If e.button = 2 Then
            triangle47_5.Visible = False
            triangle47_6.Visible = True
            ' BringToFront puts the swapped-in piece above its sibling controls in the z-order, so
            ' it is not hidden behind pieces it overlaps.
            triangle47_6.BringToFront()
            Exit Sub
        End If
        '**************************************maintien du clic gauche*****************
        If e.button = 1 Then
            ' Only a release of button 1 clears _mouseDown. Any release other than button 2 still
            ' goes on to the docking logic below.
            _mouseDown = False
            '*****************************************************************************
        End If
        '************************************deplacement du triangle mobile de la ligne du haut*********************
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0 : chiffre1g = 3 : chiffre1d = 7 : chiffre1b = 2
        ' First placement: a runs from 1 to 61 and b takes 2, 4 and 6, so every even-suffixed name
        ' from triangle1_2 to triangle61_6 is tried. For each name, the inner For Each walks all
        ' of Panel1's controls to find the one with that name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as fixed, and only those whose Top lies above
                        ' socle1.Top minus one piece height, so a piece at or below that line is
                        ' never a docking target.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the suffix. For triangle12_4 this gives "12_4", so couleur1 becomes
                            ' "coul12_4d", and the test below reads couleur right after
                            ' couleur_triangle has run.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted within ±10 px on both axes of the spot 30 px
                            ' right of the fixed piece. For a fixed piece at Top 100, Left 210, a
                            ' Top of 90–110 and a Left of 230–250 qualify. The scan does not stop
                            ' at a match, so the last qualifying piece scanned decides the final
                            ' position.
                            If triangle47_5.Top - ctrl.Top <= 10 And triangle47_5.Top - ctrl.Top >= -10 And triangle47_5.Left - (ctrl.Left + 30) <= 10 And triangle47_5.Left - (ctrl.Left + 30) >= -10 Then
                                '**************************verification de la couleur pour le chiffre 2d*******************************
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                Else
                                    ' Wrong colour: the piece jumps to triangle47_2's position and
                                    ' the handler ends at once, skipping the counter and the
                                    ' calculation form.
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    Exit Sub
                                End If
                                '****************************mis en place du triangle mobile au dessus du triangle fixe********************
                                triangle47_5.Top = ctrl.Top
                                triangle47_5.Left = ctrl.Left + 30
                                ' Disabling marks this piece as fixed; the Enabled = False filters
                                ' in every search of this handler rely on that state.
                                triangle47_5.Enabled = False
                                trg1 = 1
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '**********************************************deplacement du triangle mobile de la ligne du haut a droite********************
        If trg1 = 1 Then
            ' Second neighbour for the first placement: a fixed piece exactly 30 px to the right
            ' at the same Top. Exact equality is used here rather than the ±10 px window, so only
            ' a piece at precisely that offset counts.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This reads the neighbour's "g" face, the side that touches this
                                ' piece when it sits to the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle47_5.Left + 30 = ctrl2.Left And triangle47_5.Top = ctrl2.Top Then
                                    '********************************verification de la couleur du chiffre 3g*********************
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the whole drop. The piece returns to
                                        ' triangle47_2's position and is re-enabled, because the
                                        ' first search had already disabled it.
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        triangle47_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '**************************************deplacement du triangle mobile de la ligne du haut au dessus*******************
        If trg1 = 1 Then
            ' Third neighbour: a fixed piece exactly 53 px below at the same Left. Its "h" face
            ' accepts any of the codes 1, 2, 3 or 4, unlike the two-code tests on the side faces.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle47_5.Top + 53 = ctrl3.Top And triangle47_5.Left = ctrl3.Left Then
                                    '*********************************verification du chiffre 4h*************************************
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the single field for the lower neighbour's
                                        ' number; the second placement also writes it.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        triangle47_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '****************************remise en place du triangle mobile sur le triangle fixe*****************************
        For h = 1 To 61
            ' Overlap guard: this loop walks the odd-suffixed names (_1, _3, _5) from 1 to 61. It
            ' runs even when nothing snapped, and then it compares against the raw drop position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle47_5 has an odd suffix itself and was disabled when it
                            ' snapped, so the name test keeps it from matching its own position. A
                            ' match against any other disabled piece sends this one back and ends
                            ' the handler.
                            If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then
                                triangle47_5.Enabled = True
                                triangle47_5.Top = triangle47_2.Top
                                triangle47_5.Left = triangle47_2.Left
                                triangle47_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '******************************************ouverture du formulaire vers la gauche***************************************
        If trg1 = 1 Then
            ' Show is non-modal, so the handler keeps running and fills the new form's fields
            ' after it appears. Each successful drop opens its own calculseul instance.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' Row 1 pairs the left neighbour's chiffre2d with chiffre1g. operation picks the sign:
            ' 1 gives "+" with the neighbour's number first, 2 gives "-", 3 gives "x" and 4 gives
            ' ":". For any other value, row 1 keeps whatever the form had.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value goes first. 5 against 3 gives 5 - 3, while 2
                ' against 3 gives 3 - 2; on a tie the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before each draw.
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int yields 1 or 2. That
                ' picks at random which factor is written first for "x". mul is a shared field
                ' that each row overwrites.
                mul = Int(2 * Rnd + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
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
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b, again only when that
            ' neighbour was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both number boxes and in its result box, and
            ' the result box is disabled.
            If trd1 = 0 Then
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
            ' The total box is disabled only when row 1 is the sole row.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets a label of nombrechiffre followed
            ' by " x", for example "3 x" when nombrechiffre is 3. m1 and m2 are always set; m3 to
            ' m6 are set only for the rows present.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '*************************************le triangle mobile remplace le triangle fixe******************************
        If trg1 = 0 Then
            ' Second placement, tried only when the first found nothing: dock with the fixed piece
            ' on the right, 30 px to its left. The loops and the ±10 px window mirror the first
            ' search, but the fixed piece's "g" face is read and must have colour 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' A fixed piece at Left 240 gives a target Left of 210. A drop
                                ' with Left 200–220 and a Top within 10 px of the fixed piece's
                                ' Top qualifies.
                                If triangle47_5.Top - ctrl.Top <= 10 And triangle47_5.Top - ctrl.Top >= -10 And triangle47_5.Left - (ctrl.Left - 30) <= 10 And triangle47_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                    Else
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                    ' The piece snaps to the fixed piece's Left minus 30 at the
                                    ' same Top, and is then locked the same way as in the first
                                    ' placement.
                                    triangle47_5.Top = ctrl.Top
                                    triangle47_5.Left = ctrl.Left - 30
                                    triangle47_5.Enabled = False
                                    trg2 = 1
                                    gauche = 1
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the fixed piece on the right, the second neighbour is looked for exactly 30 px
            ' to the left at the same Top. Its "d" face needs colour 2 or 4 and supplies
            ' chiffre3d, which is later paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_5.Left - 30 = ctrl2.Left And triangle47_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour search is the same as in the first placement. It writes the same
            ' chiffre4h field and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle47_5.Top + 53 = ctrl3.Top And triangle47_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as after the first placement, now checked against the position
            ' taken in this branch.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then
                                    triangle47_5.Enabled = True
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    triangle47_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this form, row 1 pairs the right-hand fixed piece's chiffre2g with chiffre1d, and
            ' row 2 pairs chiffre3d with chiffre1g. The sign and larger-first rules match the
            ' first form.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again pairs chiffre4h with chiffre1b, gated on trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are blanked exactly as in the first form, but using this placement's
                ' own flags trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '*************************************le triangle mobile remplace le triangle fixe a en dessous ******************************
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement found a piece: the piece
            ' docks directly above a fixed piece, 53 px higher at the same Left.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 measures the gap from the target Top of
                                ' ctrl.Top - 53. A fixed piece at Top 300 accepts a Top of
                                ' 237–257, with Left within 10 px of ctrl.Left.
                                If triangle47_5.Top - ctrl.Top + 53 <= 10 And triangle47_5.Top - ctrl.Top + 53 >= -10 And triangle47_5.Left - ctrl.Left <= 10 And triangle47_5.Left - ctrl.Left >= -10 Then
                                    ' The supporting piece's "h" face accepts codes 1 to 4, and
                                    ' its chiffreh becomes chiffre2h.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                    Else
                                        triangle47_5.Top = triangle47_2.Top
                                        triangle47_5.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                    ' The piece snaps 53 px above the fixed piece at the same Left
                                    ' and is locked; the side searches that follow use this exact
                                    ' position.
                                    triangle47_5.Top = ctrl.Top - 53
                                    triangle47_5.Left = ctrl.Left
                                    triangle47_5.Enabled = False
                                    trg3 = 1
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours of the raised piece: a fixed piece exactly 30 px to the left is read
            ' on its "d" face, which must have colour 2 or 4, and sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_5.Left - 30 = ctrl2.Left And triangle47_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The next search looks exactly 30 px to the right and reads the "g" face, which must
            ' have colour 1 or 4. It sets chiffre3g and the same flag trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle47_5.Left + 30 = ctrl3.Left And triangle47_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle47_5.Top = triangle47_2.Top
                                            triangle47_5.Left = triangle47_2.Left
                                            triangle47_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, checked against the position 53 px above the supporting piece.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_5.Top = ctrl4.Top And triangle47_5.Left = ctrl4.Left And ctrl4.Name <> "triangle47_5" Then
                                    triangle47_5.Enabled = True
                                    triangle47_5.Top = triangle47_2.Top
                                    triangle47_5.Left = triangle47_2.Left
                                    triangle47_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the supporting piece's chiffre2h with this piece's chiffre1b. Row 2,
            ' when trd3 is set, is filled from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Absent rows are blanked using trd3 and trh3, with the same "/" and disabled
                ' result boxes as in the other forms.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '**************************************************compteur d'opération*************************************************
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up once per successful placement, whichever of the three branches
            ' produced it, and the compteur label shows the running total kept in
            ' compteurtriangle.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        '************************************le triangle mobile retourne en place*************************************************************
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement matched, so the piece returns to triangle47_2's position. Drops
            ' rejected for colour or overlap have already left through Exit Sub and never reach
            ' this step.
            triangle47_5.Top = triangle47_2.Top
            triangle47_5.Left = triangle47_2.Left
        End If

    End Sub

End Class
