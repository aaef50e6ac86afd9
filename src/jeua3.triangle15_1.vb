' Handles the release of the draggable tile triangle15_1 on Panel1. A right release swaps it for
' triangle15_2; any other release tries to snap it beside an already placed tile and then checks
' its other edges against their neighbours. Placed tiles are the disabled controls named
' triangleN_M. Each edge is checked by putting a name into couleur1 or chiffre, then calling
' couleur_triangle or chiffrage, then reading couleur or chiffred, chiffreg or chiffreh. Three
' attachment cases are tried in order: against an anchor's right edge, against its left edge, then
' above it, and a later case runs only if the earlier ones did not snap. A snap that survives the
' colour and overlap checks opens a calculseul form with one to three operations and raises the
' placed-tile counter; otherwise the tile goes back to triangle15_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. Its progress is kept in form-level fields (the
    ''' trg*, trd* and trh* flags and the chiffre* digits) rather than in locals, so each of those
    ''' fields is reset or assigned here before it is read.
    ''' </summary>
    Private Sub triangle15_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_1.MouseUpEvent

        ' One calculseul window per attachment case: EndlessNavigation when the tile snaps to an
        ' anchor's right edge, EndlessNavigation1 for a left edge and EndlessNavigation2 for a
        ' snap above an anchor. At most one is created per release, because case 2 runs only when
        ' case 1 failed and case 3 only when both failed.
        Dim EndlessNavigation As calculseul
        Dim EndlessNavigation1 As calculseul
        Dim EndlessNavigation2 As calculseul

        ' A right release swaps this tile for its twin triangle15_2 and brings the twin to the
        ' front so it draws over overlapping tiles. The rest of the handler does not run afterwards.
        If e.button = 2 Then

            triangle15_1.Visible = False
            triangle15_2.Visible = True
            triangle15_2.BringToFront()
            Exit Sub

        End If

        ' A left release ends the drag tracked by _mouseDown. The snapping logic below still runs
        ' for any button other than the right one, a middle release included.
        If e.button = 1 Then
            _mouseDown = False


        End If

        ' Clear the outcomes of the previous release. trg1, trg2 and trg3 record which attachment
        ' case snapped, and trd* and trh* record whether that case found its second and third
        ' neighbour. Later blocks branch on these values, so without this reset an old success
        ' could reopen a form or count the tile again.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed digits on this tile's own edges: 4 on the left (g), 5 on the right (d), and 4 for
        ' the b edge, which meets a neighbour's h edge. Each one is shown as the operand beside
        ' the matching neighbour digit in the calculseul form.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1b = 4

        ' Case 1 looks for a placed anchor whose right edge the tile was dropped against. Only
        ' even-suffixed names (triangleN_2, _4 and _6, for N from 1 to 61) are tried as anchors;
        ' odd-suffixed tiles are only checked for overlap further down.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                ' Panel1.Controls is scanned again for each candidate name, and only a control
                ' whose Name equals the built string is considered, so a name with no such control
                ' matches nothing.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, which marks a placed tile, and must sit
                        ' above the base: its Top must be less than socle1.Top minus one tile
                        ' height. With socle1.Top = 500 and a height of 53, only anchors with Top
                        ' below 447 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d", which
                            ' names the anchor's right (d) edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested straight after this call, so couleur1 has to be
                            ' assigned first.
                            couleur_triangle()
                            ' Snap tolerance: the tile must be within 10 px on each axis of the
                            ' spot 30 px right of the anchor at the anchor's Top. With the anchor
                            ' at Left 200, Top 100, a drop at Left 235, Top 104 differs by 5 and 4
                            ' and qualifies; a drop at Left 245 differs by 15 and does not.
                            If triangle15_1.Top - ctrl.Top <= 10 And triangle15_1.Top - ctrl.Top >= -10 And (triangle15_1.Left - (ctrl.Left + 30) <= 10 And triangle15_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' A right edge takes the tile only for colour codes 1 or 4, and
                                ' code 4 passes in every direction checked below. Any other code
                                ' on an anchor that is close enough rejects the drop at once, even
                                ' if a later anchor in the scan would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage works on the name in chiffre, and its result for a
                                    ' d edge is read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Align exactly with the anchor and disable the tile. Every
                                    ' scan here considers only disabled controls, so this also
                                    ' marks the tile itself as placed.
                                    triangle15_1.Top = ctrl.Top
                                    triangle15_1.Left = ctrl.Left + 30
                                    triangle15_1.Enabled = False

                                    trg1 = 1

                                Else

                                    ' Rejected colour: the tile goes back to where its twin
                                    ' triangle15_2 sits. Exit Sub skips the later cases, the form
                                    ' and the counter.
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left

                                    Exit Sub

                                End If


                            End If
                        End If

                    End If
                Next
            Next
        Next

        'si c'est calculer seul alors

        If trg1 = 1 Then

            ' Once snapped, the tile's other edges are checked against tiles already placed.
            ' Unlike the anchor search, these neighbour scans do not apply the socle1 height
            ' filter.
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The right neighbour must sit exactly at Left + 30 with the same
                                ' Top. Exact equality works because the tile was just aligned to
                                ' its anchor; a control off by even 1 px is ignored, not rejected.
                                If triangle15_1.Left + 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then

                                    ' A neighbour whose g edge has a colour other than 3 or 4
                                    ' makes the placement invalid. The tile moves back and is
                                    ' enabled again, which undoes the Enabled = False set when it
                                    ' snapped, so it can be dragged once more.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the form's
                                        ' second row, and trd1 records that this row is filled.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        triangle15_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        'si c'est calculer seul alors
        If trg1 = 1 Then

            ' Lower neighbour: a disabled control exactly 53 px lower at the same Left, checked on
            ' its h edge and later paired with chiffre1b. Colour codes 2 or 4 pass; any other code
            ' undoes the placement as in the check above.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle15_1.Top + 53 = ctrl3.Top And triangle15_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        triangle15_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If


                        End If
                    Next
                Next
            Next

        End If


        'enlever lorsque la commande est cliquée


        For h = 1 To 61
            ' Overlap check: if a different placed odd-suffixed tile occupies exactly the tile's
            ' position, the drop is cancelled. The name test excludes triangle15_1 itself, which
            ' is odd-suffixed and, once snapped, disabled at its own position, so it would
            ' otherwise always match.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then


                                ' Exit Sub here skips the form and the counter even when trg1 is
                                ' already 1.
                                triangle15_1.Enabled = True
                                triangle15_1.Top = triangle15_2.Top
                                triangle15_1.Left = triangle15_2.Left
                                triangle15_1.Enabled = True
                                Exit Sub


                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Show is not modal, so the window appears at once and its labels are filled just after.
        ' The first row pairs the anchor's right digit chiffre2d with this tile's left digit
        ' chiffre1g.
        If trg1 = 1 Then

            EndlessNavigation = New calculseul
            EndlessNavigation.Show()
            ' operation picks the sign. 1 (addition) keeps the neighbour digit first, 2
            ' (subtraction) and 4 (division) put the larger value first, and 3 (multiplication)
            ' orders the pair at random. Any other value leaves this row's labels untouched.
            If operation = 1 Then
                EndlessNavigation.chiffre1.Text = chiffre2d
                EndlessNavigation.chiffre2.Text = chiffre1g
                EndlessNavigation.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger operand goes first: chiffre2d = 3 and chiffre1g = 4 show 4 - 3. On a
                ' tie the Else branch puts chiffre1g first, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    EndlessNavigation.chiffre1.Text = chiffre2d
                    EndlessNavigation.chiffre2.Text = chiffre1g
                Else
                    EndlessNavigation.chiffre1.Text = chiffre1g
                    EndlessNavigation.chiffre2.Text = chiffre2d
                End If
                EndlessNavigation.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) gives 1 or 2,
                ' because Rnd lies in [0, 1) and 2 * Rnd + 1 lies in [1, 3). Rnd = 0.7 gives 2.4,
                ' Int gives 2, and the tile's own digit goes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    EndlessNavigation.chiffre1.Text = chiffre2d
                    EndlessNavigation.chiffre2.Text = chiffre1g
                Else
                    EndlessNavigation.chiffre1.Text = chiffre1g
                    EndlessNavigation.chiffre2.Text = chiffre2d
                End If
                EndlessNavigation.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    EndlessNavigation.chiffre1.Text = chiffre2d
                    EndlessNavigation.chiffre2.Text = chiffre1g
                Else
                    EndlessNavigation.chiffre1.Text = chiffre1g
                    EndlessNavigation.chiffre2.Text = chiffre2d
                End If
                EndlessNavigation.signe1.Text = ":"
            End If

            ' Second row only when the right-hand neighbour was found. It uses the same sign
            ' rules, with chiffre3g against this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    EndlessNavigation.chiffre3.Text = chiffre3g
                    EndlessNavigation.chiffre4.Text = chiffre1d
                    EndlessNavigation.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        EndlessNavigation.chiffre3.Text = chiffre3g
                        EndlessNavigation.chiffre4.Text = chiffre1d
                    Else
                        EndlessNavigation.chiffre3.Text = chiffre1d
                        EndlessNavigation.chiffre4.Text = chiffre3g
                    End If
                    EndlessNavigation.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        EndlessNavigation.chiffre3.Text = chiffre3g
                        EndlessNavigation.chiffre4.Text = chiffre1d
                    Else
                        EndlessNavigation.chiffre3.Text = chiffre1d
                        EndlessNavigation.chiffre4.Text = chiffre3g
                    End If
                    EndlessNavigation.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        EndlessNavigation.chiffre3.Text = chiffre3g
                        EndlessNavigation.chiffre4.Text = chiffre1d
                    Else
                        EndlessNavigation.chiffre3.Text = chiffre1d
                        EndlessNavigation.chiffre4.Text = chiffre3g
                    End If
                    EndlessNavigation.signe2.Text = ":"
                End If


            End If

            ' Third row pairs the lower neighbour's chiffre4h with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    EndlessNavigation.chiffre5.Text = chiffre4h
                    EndlessNavigation.chiffre6.Text = chiffre1b
                    EndlessNavigation.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        EndlessNavigation.chiffre5.Text = chiffre4h
                        EndlessNavigation.chiffre6.Text = chiffre1b
                    Else
                        EndlessNavigation.chiffre5.Text = chiffre1b
                        EndlessNavigation.chiffre6.Text = chiffre4h
                    End If
                    EndlessNavigation.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        EndlessNavigation.chiffre5.Text = chiffre4h
                        EndlessNavigation.chiffre6.Text = chiffre1b
                    Else
                        EndlessNavigation.chiffre5.Text = chiffre1b
                        EndlessNavigation.chiffre6.Text = chiffre4h
                    End If
                    EndlessNavigation.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        EndlessNavigation.chiffre5.Text = chiffre4h
                        EndlessNavigation.chiffre6.Text = chiffre1b
                    Else
                        EndlessNavigation.chiffre5.Text = chiffre1b
                        EndlessNavigation.chiffre6.Text = chiffre4h
                    End If
                    EndlessNavigation.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour shows "/" in both operand labels and in its result control, and
            ' that result control is disabled.
            If trd1 = 0 Then

                EndlessNavigation.chiffre3.Text = "/"
                EndlessNavigation.chiffre4.Text = "/"
                EndlessNavigation.resultat2.Text = "/"
                EndlessNavigation.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                EndlessNavigation.chiffre5.Text = "/"
                EndlessNavigation.chiffre6.Text = "/"
                EndlessNavigation.resultat3.Text = "/"
                EndlessNavigation.resultat3.Enabled = False

            End If

            ' When only the first row is filled, the total control is also set to "/" and
            ' disabled.
            If trd1 = 0 And trh1 = 0 Then

                EndlessNavigation.total.Text = "/"
                EndlessNavigation.total.Enabled = False

            End If
            ' When chiffremultiple is 1, the operand labels of each filled row (m1 and m2, m3 and
            ' m4, m5 and m6) get nombrechiffre followed by " x". Labels of rows left empty are not
            ' changed.
            If chiffremultiple = 1 Then
                EndlessNavigation.m1.Text = nombrechiffre & " x"
                EndlessNavigation.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    EndlessNavigation.m3.Text = nombrechiffre & " x"
                    EndlessNavigation.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    EndlessNavigation.m5.Text = nombrechiffre & " x"
                    EndlessNavigation.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Case 2 runs only when case 1 did not snap. Here the tile is dropped against an anchor's
        ' left edge, to the anchor's left. The search mirrors case 1, with the target spot at Left
        ' - 30 and the anchor's g edge, which takes colour codes 3 or 4.
        If trg1 = 0 Then

            'enlever gauche car clique a gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Anchor at Left 200, Top 100: a drop at Left 162, Top 95 differs
                                ' from 170 by -8 and from 100 by -5, so the tile snaps to Left
                                ' 170, Top 100.
                                If triangle15_1.Top - ctrl.Top <= 10 And triangle15_1.Top - ctrl.Top >= -10 And triangle15_1.Left - (ctrl.Left - 30) <= 10 And triangle15_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle15_1.Top = ctrl.Top
                                        triangle15_1.Left = ctrl.Left - 30
                                        triangle15_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case; nothing in this handler
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'calculer seul si c'est gauche
            If trg2 = 1 Then

                ' Mirror of the case 1 neighbour scan: a placed control one tile width further
                ' left, checked on its d edge (colour 1 or 4), gives chiffre3d, which is later
                ' paired with chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After the snap the tile's Left equals the anchor's Left -
                                    ' 30, so this looks one more tile width left: a tile at Left
                                    ' 170 needs a control at Left 140.
                                    If triangle15_1.Left - 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' 'suite de la commande prolongement

            If trg2 = 1 Then

                ' Lower-neighbour check, the same as in case 1, storing chiffre4h and setting
                ' trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle15_1.Top + 53 = ctrl3.Top And triangle15_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If


            ' The same overlap check again, so that a case 2 snap onto a position already held by
            ' an odd-suffixed tile is cancelled before its form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                    triangle15_1.Enabled = True
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left
                                    triangle15_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for case 2, with the same layout and sign rules. The first row shows the
            ' anchor's left digit chiffre2g against this tile's right digit chiffre1d.
            If trg2 = 1 Then

                EndlessNavigation1 = New calculseul
                EndlessNavigation1.Show()
                If operation = 1 Then
                    EndlessNavigation1.chiffre1.Text = chiffre2g
                    EndlessNavigation1.chiffre2.Text = chiffre1d
                    EndlessNavigation1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        EndlessNavigation1.chiffre1.Text = chiffre2g
                        EndlessNavigation1.chiffre2.Text = chiffre1d
                    Else
                        EndlessNavigation1.chiffre1.Text = chiffre1d
                        EndlessNavigation1.chiffre2.Text = chiffre2g
                    End If
                    EndlessNavigation1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        EndlessNavigation1.chiffre1.Text = chiffre2g
                        EndlessNavigation1.chiffre2.Text = chiffre1d
                    Else
                        EndlessNavigation1.chiffre1.Text = chiffre1d
                        EndlessNavigation1.chiffre2.Text = chiffre2g
                    End If
                    EndlessNavigation1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        EndlessNavigation1.chiffre1.Text = chiffre2g
                        EndlessNavigation1.chiffre2.Text = chiffre1d
                    Else
                        EndlessNavigation1.chiffre1.Text = chiffre1d
                        EndlessNavigation1.chiffre2.Text = chiffre2g
                    End If
                    EndlessNavigation1.signe1.Text = ":"
                End If

                ' The second row for case 2 uses the left neighbour's chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        EndlessNavigation1.chiffre3.Text = chiffre3d
                        EndlessNavigation1.chiffre4.Text = chiffre1g
                        EndlessNavigation1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            EndlessNavigation1.chiffre3.Text = chiffre3d
                            EndlessNavigation1.chiffre4.Text = chiffre1g
                        Else
                            EndlessNavigation1.chiffre3.Text = chiffre1g
                            EndlessNavigation1.chiffre4.Text = chiffre3d
                        End If
                        EndlessNavigation1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            EndlessNavigation1.chiffre3.Text = chiffre3d
                            EndlessNavigation1.chiffre4.Text = chiffre1g
                        Else
                            EndlessNavigation1.chiffre3.Text = chiffre1g
                            EndlessNavigation1.chiffre4.Text = chiffre3d
                        End If
                        EndlessNavigation1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            EndlessNavigation1.chiffre3.Text = chiffre3d
                            EndlessNavigation1.chiffre4.Text = chiffre1g
                        Else
                            EndlessNavigation1.chiffre3.Text = chiffre1g
                            EndlessNavigation1.chiffre4.Text = chiffre3d
                        End If
                        EndlessNavigation1.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        EndlessNavigation1.chiffre5.Text = chiffre4h
                        EndlessNavigation1.chiffre6.Text = chiffre1b
                        EndlessNavigation1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            EndlessNavigation1.chiffre5.Text = chiffre4h
                            EndlessNavigation1.chiffre6.Text = chiffre1b
                        Else
                            EndlessNavigation1.chiffre5.Text = chiffre1b
                            EndlessNavigation1.chiffre6.Text = chiffre4h
                        End If
                        EndlessNavigation1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            EndlessNavigation1.chiffre5.Text = chiffre4h
                            EndlessNavigation1.chiffre6.Text = chiffre1b
                        Else
                            EndlessNavigation1.chiffre5.Text = chiffre1b
                            EndlessNavigation1.chiffre6.Text = chiffre4h
                        End If
                        EndlessNavigation1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            EndlessNavigation1.chiffre5.Text = chiffre4h
                            EndlessNavigation1.chiffre6.Text = chiffre1b
                        Else
                            EndlessNavigation1.chiffre5.Text = chiffre1b
                            EndlessNavigation1.chiffre6.Text = chiffre4h
                        End If
                        EndlessNavigation1.signe3.Text = ":"
                    End If

                End If

                ' Placeholders and disabled result controls for the rows that case 2 did not fill.
                If trd2 = 0 Then

                    EndlessNavigation1.chiffre3.Text = "/"
                    EndlessNavigation1.chiffre4.Text = "/"
                    EndlessNavigation1.resultat2.Text = "/"
                    EndlessNavigation1.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    EndlessNavigation1.chiffre5.Text = "/"
                    EndlessNavigation1.chiffre6.Text = "/"
                    EndlessNavigation1.resultat3.Text = "/"
                    EndlessNavigation1.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    EndlessNavigation1.total.Text = "/"
                    EndlessNavigation1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    EndlessNavigation1.m1.Text = nombrechiffre & " x"
                    EndlessNavigation1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        EndlessNavigation1.m3.Text = nombrechiffre & " x"
                        EndlessNavigation1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        EndlessNavigation1.m5.Text = nombrechiffre & " x"
                        EndlessNavigation1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Case 3 runs only when neither side snap happened. Here the tile is dropped above an
        ' anchor and matched on the anchor's h edge, which takes colour codes 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 near 0 means the tile sits about 53 px above
                                ' the anchor. Anchor at Top 150, Left 200 and a drop at Top 100,
                                ' Left 207 give 3 and 7, so the tile snaps to Top 97, Left 200.
                                If triangle15_1.Top - ctrl.Top + 53 <= 10 And triangle15_1.Top - ctrl.Top + 53 >= -10 And triangle15_1.Left - ctrl.Left <= 10 And triangle15_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle15_1.Top = ctrl.Top - 53
                                        triangle15_1.Left = ctrl.Left
                                        triangle15_1.Enabled = False

                                        trg3 = 1
                                    Else

                                        triangle15_1.Top = triangle15_2.Top
                                        triangle15_1.Left = triangle15_2.Left
                                        Exit Sub


                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Side neighbours after a snap above an anchor: first a placed control exactly 30 px
            ' to the left, checked on its d edge (colour 1 or 4), which fills chiffre3d and sets
            ' trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the tile at Left 200, this needs a control at Left 170
                                    ' with the same Top.
                                    If triangle15_1.Left - 30 = ctrl2.Left And triangle15_1.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If


                            End If

                        Next
                    Next
                Next
            End If

            ' Then a placed control exactly 30 px to the right, whose g-edge colour must be 3 or
            ' 4. On a match, chiffrage fills chiffre3g and trd3 is set; on any other colour the
            ' placement is undone.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' With the tile at Left 200, this needs a control at Left 230
                                    ' with the same Top.
                                    If triangle15_1.Left + 30 = ctrl3.Left And triangle15_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle15_1.Top = triangle15_2.Top
                                            triangle15_1.Left = triangle15_2.Left
                                            triangle15_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            'enlever lorsque la commande est cliquée
            For h = 1 To 61
                ' The overlap check once more, before the case 3 form opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_1.Top = ctrl4.Top And triangle15_1.Left = ctrl4.Left And ctrl4.Name <> "triangle15_1" Then
                                    triangle15_1.Enabled = True
                                    triangle15_1.Top = triangle15_2.Top
                                    triangle15_1.Left = triangle15_2.Left
                                    triangle15_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for case 3: the first row shows the anchor's h digit chiffre2h against this
            ' tile's chiffre1b.
            If trg3 = 1 Then

                EndlessNavigation2 = New calculseul
                EndlessNavigation2.Show()
                If operation = 1 Then
                    EndlessNavigation2.chiffre1.Text = chiffre2h
                    EndlessNavigation2.chiffre2.Text = chiffre1b
                    EndlessNavigation2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        EndlessNavigation2.chiffre1.Text = chiffre2h
                        EndlessNavigation2.chiffre2.Text = chiffre1b
                    Else
                        EndlessNavigation2.chiffre1.Text = chiffre1b
                        EndlessNavigation2.chiffre2.Text = chiffre2h
                    End If
                    EndlessNavigation2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        EndlessNavigation2.chiffre1.Text = chiffre2h
                        EndlessNavigation2.chiffre2.Text = chiffre1b
                    Else
                        EndlessNavigation2.chiffre1.Text = chiffre1b
                        EndlessNavigation2.chiffre2.Text = chiffre2h
                    End If
                    EndlessNavigation2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        EndlessNavigation2.chiffre1.Text = chiffre2h
                        EndlessNavigation2.chiffre2.Text = chiffre1b
                    Else
                        EndlessNavigation2.chiffre1.Text = chiffre1b
                        EndlessNavigation2.chiffre2.Text = chiffre2h
                    End If
                    EndlessNavigation2.signe1.Text = ":"
                End If

                ' The second row uses chiffre3d against chiffre1g, under the same sign rules as
                ' the other forms.
                If trd3 = 1 Then
                    If operation = 1 Then
                        EndlessNavigation2.chiffre3.Text = chiffre3d
                        EndlessNavigation2.chiffre4.Text = chiffre1g
                        EndlessNavigation2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            EndlessNavigation2.chiffre3.Text = chiffre3d
                            EndlessNavigation2.chiffre4.Text = chiffre1g
                        Else
                            EndlessNavigation2.chiffre3.Text = chiffre1g
                            EndlessNavigation2.chiffre4.Text = chiffre3d
                        End If
                        EndlessNavigation2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            EndlessNavigation2.chiffre3.Text = chiffre3d
                            EndlessNavigation2.chiffre4.Text = chiffre1g
                        Else
                            EndlessNavigation2.chiffre3.Text = chiffre1g
                            EndlessNavigation2.chiffre4.Text = chiffre3d
                        End If
                        EndlessNavigation2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            EndlessNavigation2.chiffre3.Text = chiffre3d
                            EndlessNavigation2.chiffre4.Text = chiffre1g
                        Else
                            EndlessNavigation2.chiffre3.Text = chiffre1g
                            EndlessNavigation2.chiffre4.Text = chiffre3d
                        End If
                        EndlessNavigation2.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when trh3 is 1, with chiffre4h against chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        EndlessNavigation2.chiffre5.Text = chiffre4h
                        EndlessNavigation2.chiffre6.Text = chiffre1b
                        EndlessNavigation2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            EndlessNavigation2.chiffre5.Text = chiffre4h
                            EndlessNavigation2.chiffre6.Text = chiffre1b
                        Else
                            EndlessNavigation2.chiffre5.Text = chiffre1b
                            EndlessNavigation2.chiffre6.Text = chiffre4h
                        End If
                        EndlessNavigation2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            EndlessNavigation2.chiffre5.Text = chiffre4h
                            EndlessNavigation2.chiffre6.Text = chiffre1b
                        Else
                            EndlessNavigation2.chiffre5.Text = chiffre1b
                            EndlessNavigation2.chiffre6.Text = chiffre4h
                        End If
                        EndlessNavigation2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            EndlessNavigation2.chiffre5.Text = chiffre4h
                            EndlessNavigation2.chiffre6.Text = chiffre1b
                        Else
                            EndlessNavigation2.chiffre5.Text = chiffre1b
                            EndlessNavigation2.chiffre6.Text = chiffre4h
                        End If
                        EndlessNavigation2.signe3.Text = ":"
                    End If
                End If


                ' Placeholders for the rows that case 3 left empty, the same as in the other
                ' forms.
                If trd3 = 0 Then

                    EndlessNavigation2.chiffre3.Text = "/"
                    EndlessNavigation2.chiffre4.Text = "/"
                    EndlessNavigation2.resultat2.Text = "/"
                    EndlessNavigation2.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    EndlessNavigation2.chiffre5.Text = "/"
                    EndlessNavigation2.chiffre6.Text = "/"
                    EndlessNavigation2.resultat3.Text = "/"
                    EndlessNavigation2.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    EndlessNavigation2.total.Text = "/"
                    EndlessNavigation2.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    EndlessNavigation2.m1.Text = nombrechiffre & " x"
                    EndlessNavigation2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        EndlessNavigation2.m3.Text = nombrechiffre & " x"
                        EndlessNavigation2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        EndlessNavigation2.m5.Text = nombrechiffre & " x"
                        EndlessNavigation2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Only a snap that passed the colour and overlap checks gets here, since every rejection
        ' above leaves through Exit Sub. compteurtriangle counts placed tiles and compteur
        ' displays the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' Nothing snapped, because no anchor was within 10 px in any of the three directions. The
        ' tile goes back to its twin's spot, and no form is shown.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle15_1.Top = triangle15_2.Top
            triangle15_1.Left = triangle15_2.Left

        End If


    End Sub

End Class
