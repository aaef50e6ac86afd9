' Handles the mouse release on the draggable tile triangle56_3 inside Panel1. It either swaps the
' tile for triangle56_4 or tries to snap it next to an already placed triangle whose name ends in
' an even number. Three placements are tried in a fixed order: anchor to the tile's left, anchor
' to its right, then anchor below it. Each accepts the anchor only if the colour code that
' couleur_triangle leaves in couleur fits. After a snap, the other neighbours are checked the same
' way, and a placed odd-numbered triangle at the exact same spot cancels the move. Only then is
' one calculseul form opened, with one exercise row per matching edge, and compteurtriangle is
' incremented. Any rejection sends the tile back to triangle56_2's position. Shared class-level
' fields (the tr flags, chiffre values, couleur1, chiffre, couleur and mul) carry data between
' this handler, couleur_triangle and chiffrage.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle56_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_3.MouseUpEvent
        ' One form reference per placement orientation. The trg flags make the three orientations
        ' exclusive, so a single release creates at most one calculseul form.
        Dim f_calculseul As calculseul
        Dim f_calculseul2 As calculseul
        Dim f_calculseul3 As calculseul
        ' The right button hides this tile and shows triangle56_4 in its place. The handler leaves
        ' here, so the placement checks below do not run for triangle56_3.
        If e.button = 2 Then
            triangle56_3.Visible = 0
            triangle56_4.Visible = 1
            ' Raises triangle56_4 above overlapping tiles on Panel1 so it is the one seen and
            ' clicked after the swap.
            triangle56_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left-button release clears _mouseDown. Buttons other than 1 and 2 fall
            ' through to the placement logic without touching it.
            _mouseDown = 0
        End If

        ' These flags are not declared in the method, so they keep their values from the previous
        ' release. They must all be zeroed before the scans, or a stale 1 would open a form, fill
        ' a row or bump the counter for this drop. trgN marks the anchor found for orientation N,
        ' trdN a side neighbour, and trhN a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own numbers. chiffre1g is paired with a neighbour on the left,
        ' chiffre1d with one on the right, and chiffre1b with one below. They are reset on every
        ' release because the exercise rows read them directly.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 4

        ' Builds each candidate name "triangle<a>_<b>" for a from 1 to 61 and b = 2, 4, 6. For
        ' each name it walks every control in Panel1 looking for a name match, so roughly 183
        ' names times the panel's control count are compared per scan.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control is one already placed, since this handler disables
                        ' the tile itself when it snaps. The Top bound only accepts anchors lying
                        ' higher than one triangle1_1 height above socle1.
                        If ctrl.Enabled = 0 And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' "triangle" is eight characters, so Mid from position 9 keeps the
                            ' numeric suffix; the length 12 just covers any suffix up to 61_6. For
                            ' example, "triangle12_4" gives "coul12_4d", the key for that
                            ' control's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called only after couleur1 is set, and the
                            ' branch below reads couleur right after it. The order of these two
                            ' steps must stay as it is.
                            couleur_triangle()


                            ' Snap window of ±10 pixels around the slot to the right of the
                            ' anchor, which is 30 pixels right of it on the same row. Example:
                            ' anchor at Left 120, Top 200 and tile dropped at Left 148, Top 205
                            ' gives 148 − 150 = −2 and 205 − 200 = 5, both inside the window, so
                            ' the tile snaps to Left 150, Top 200.
                            If (triangle56_3.Top - ctrl.Top <= 10 And triangle56_3.Top - ctrl.Top >= -10 And triangle56_3.Left - (ctrl.Left + 30) <= 10 And triangle56_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' For this left-hand anchor only colour codes 2 and 4 are
                                ' accepted. Any other code rejects the drop outright, and no other
                                ' orientation is tried.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is driven by the chiffre key set just before it,
                                    ' and its result is then read from chiffred. chiffre2d
                                    ' therefore holds the anchor's right-edge number that faces
                                    ' this tile.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps exactly onto the slot so the neighbour and overlap
                                    ' checks that follow can use exact equality instead of a
                                    ' tolerance.
                                    triangle56_3.Top = ctrl.Top
                                    triangle56_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. This is why later scans
                                    ' of disabled controls can find triangle56_3 itself, and why
                                    ' the overlap check must exclude it by name.
                                    triangle56_3.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' Returns the tile to triangle56_2's position. Enabled is left
                                    ' unchanged because the tile was not disabled on this path.
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, this looks for a placed even-numbered triangle exactly 30 pixels
        ' to its right on the same row. That neighbour's left edge is keyed with "g".
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact comparison with no tolerance; the snap above put the tile
                                ' on the anchor's grid, so a true neighbour lines up to the pixel.
                                If triangle56_3.Left + 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                    ' Any code from 1 to 4 is accepted for this neighbour.
                                    ' Anything else undoes the placement, and Enabled = 1 is
                                    ' required here because the snap had already disabled the
                                    ' tile.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is the neighbour's left-edge number, later
                                        ' paired with this tile's chiffre1d in the form's second
                                        ' row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        triangle56_3.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed even-numbered triangle directly under the tile, keyed on its "h"
        ' edge. Only codes 3 and 4 are accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' 53 is the vertical step between rows. Example: a tile at Top
                                ' 200, Left 150 matches a triangle at Top 253, Left 150.
                                If triangle56_3.Top + 53 = ctrl3.Top And triangle56_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the number of the triangle below, later
                                        ' paired with this tile's chiffre1b in the form's third
                                        ' row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        triangle56_3.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This check runs whether or not an anchor was found. It scans odd-suffixed names (_1, _3,
        ' _5) for a placed control at exactly the tile's position and rejects the drop if one is
        ' there.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' triangle56_3 itself fits the odd-suffix pattern, and after a snap it
                            ' is disabled at its own position. Without the name test, every
                            ' successful placement would cancel itself.
                            If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And ctrl4.Name <> "triangle56_3" Then
                                triangle56_3.Enabled = 1
                                triangle56_3.Top = triangle56_2.Top
                                triangle56_3.Left = triangle56_2.Left
                                triangle56_3.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Every rejection path has already exited by this point, so a calculseul form is only
        ' created for a fully validated placement.
        If trg1 = 1 Then


            f_calculseul = New calculseul
            f_calculseul.Show()

            ' operation selects the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division with ":" as the sign. Any other value leaves the first row's fields and
            ' sign unset.
            If operation = 1 Then

                f_calculseul.chiffre1.Text = chiffre2d
                f_calculseul.chiffre2.Text = chiffre1g
                f_calculseul.signe1.Text = "+"

            Else

                If operation = 2 Then

                    ' The larger number goes first, so the subtraction never goes negative.
                    ' Example: chiffre2d = 5 and chiffre1g = 2 shows "5 - 2". With equal values
                    ' the Else branch puts chiffre1g first, which gives the same text.
                    If chiffre2d > chiffre1g Then
                        f_calculseul.chiffre1.Text = chiffre2d
                        f_calculseul.chiffre2.Text = chiffre1g
                    Else
                        f_calculseul.chiffre1.Text = chiffre1g
                        f_calculseul.chiffre2.Text = chiffre2d

                    End If
                    f_calculseul.signe1.Text = "-"

                Else

                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2 with roughly equal odds. This randomly picks which factor
                        ' is shown first.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f_calculseul.chiffre1.Text = chiffre2d
                            f_calculseul.chiffre2.Text = chiffre1g
                        Else
                            f_calculseul.chiffre1.Text = chiffre1g
                            f_calculseul.chiffre2.Text = chiffre2d
                        End If
                        f_calculseul.signe1.Text = "x"

                    Else

                        If operation = 4 Then
                            ' Division also puts the larger number first. Nothing here checks that
                            ' it divides evenly.
                            If chiffre2d > chiffre1g Then
                                f_calculseul.chiffre1.Text = chiffre2d
                                f_calculseul.chiffre2.Text = chiffre1g
                            Else
                                f_calculseul.chiffre1.Text = chiffre1g
                                f_calculseul.chiffre2.Text = chiffre2d

                            End If
                            f_calculseul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If

            ' Row two pairs the right neighbour's left-edge number (chiffre3g) with this tile's
            ' right-edge number (chiffre1d), using the same operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    f_calculseul.chiffre3.Text = chiffre3g
                    f_calculseul.chiffre4.Text = chiffre1d
                    f_calculseul.signe2.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre3g > chiffre1d Then
                            f_calculseul.chiffre3.Text = chiffre3g
                            f_calculseul.chiffre4.Text = chiffre1d
                        Else
                            f_calculseul.chiffre3.Text = chiffre1d
                            f_calculseul.chiffre4.Text = chiffre3g
                        End If
                        f_calculseul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                f_calculseul.chiffre3.Text = chiffre3g
                                f_calculseul.chiffre4.Text = chiffre1d
                            Else
                                f_calculseul.chiffre3.Text = chiffre1d
                                f_calculseul.chiffre4.Text = chiffre3g
                            End If
                            f_calculseul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    f_calculseul.chiffre3.Text = chiffre3g
                                    f_calculseul.chiffre4.Text = chiffre1d
                                Else
                                    f_calculseul.chiffre3.Text = chiffre1d
                                    f_calculseul.chiffre4.Text = chiffre3g
                                End If
                                f_calculseul.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Row three pairs the number of the triangle below (chiffre4h) with this tile's bottom
            ' number (chiffre1b).
            If trh1 = 1 Then
                If operation = 1 Then
                    f_calculseul.chiffre5.Text = chiffre4h
                    f_calculseul.chiffre6.Text = chiffre1b
                    f_calculseul.signe3.Text = "+"
                Else
                    If operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            f_calculseul.chiffre5.Text = chiffre4h
                            f_calculseul.chiffre6.Text = chiffre1b
                        Else
                            f_calculseul.chiffre5.Text = chiffre1b
                            f_calculseul.chiffre6.Text = chiffre4h
                        End If
                        f_calculseul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                f_calculseul.chiffre5.Text = chiffre4h
                                f_calculseul.chiffre6.Text = chiffre1b
                            Else
                                f_calculseul.chiffre5.Text = chiffre1b
                                f_calculseul.chiffre6.Text = chiffre4h
                            End If
                            f_calculseul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    f_calculseul.chiffre5.Text = chiffre4h
                                    f_calculseul.chiffre6.Text = chiffre1b
                                Else
                                    f_calculseul.chiffre5.Text = chiffre1b
                                    f_calculseul.chiffre6.Text = chiffre4h
                                End If
                                f_calculseul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A missing neighbour leaves its row filled with "/" and its result box disabled, so
            ' nothing can be entered for an edge that touches no triangle.
            If trd1 = 0 Then
                f_calculseul.chiffre3.Text = "/"
                f_calculseul.chiffre4.Text = "/"
                f_calculseul.resultat2.Text = "/"
                f_calculseul.resultat2.Enabled = 0

            End If
            If trh1 = 0 Then
                f_calculseul.chiffre5.Text = "/"
                f_calculseul.chiffre6.Text = "/"
                f_calculseul.resultat3.Text = "/"
                f_calculseul.resultat3.Enabled = 0

            End If
            ' The total box is blanked and disabled only when row one is the sole exercise.
            If trd1 = 0 And trh1 = 0 Then
                f_calculseul.total.Text = "/"
                f_calculseul.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each active row's multiplier labels get nombrechiffre
            ' followed by " x". Rows blanked with "/" keep their labels untouched.
            If chiffremultiple = 1 Then

                f_calculseul.m1.Text = nombrechiffre & " x"
                f_calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f_calculseul.m3.Text = nombrechiffre & " x"
                    f_calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f_calculseul.m5.Text = nombrechiffre & " x"
                    f_calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second orientation, tried only when no left-hand anchor was found: the tile sits 30
        ' pixels to the left of a placed even triangle, and that anchor's left edge ("g") is what
        ' the tile touches.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = 0 And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: anchor at Left 200 and tile dropped at Left 165 gives
                                ' 165 − (200 − 30) = −5, inside ±10, so the tile snaps to Left 170
                                ' on the anchor's row.
                                If (triangle56_3.Top - ctrl.Top <= 10 And triangle56_3.Top - ctrl.Top >= -10 And triangle56_3.Left - (ctrl.Left - 30) <= 10 And triangle56_3.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Unlike the first orientation, any code from 1 to 4 is
                                    ' accepted for this anchor.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_3.Top = ctrl.Top
                                        triangle56_3.Left = ctrl.Left - 30
                                        triangle56_3.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed even triangle exactly 30 pixels to the left of the snapped tile,
            ' keyed on its right edge ("d"), with only codes 2 or 4 accepted.
            If trg2 = 1 Then




                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle56_3.Left - 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is the left neighbour's right-edge number,
                                            ' paired with this tile's chiffre1g in the second row.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same check below the tile as in the first orientation. It writes the shared
            ' chiffre4h used by this form's third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle56_3.Top + 53 = ctrl3.Top And triangle56_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same exact-position overlap check against placed odd-suffixed triangles,
            ' repeated because the tile may have moved in this orientation.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then

                                ' The name exclusion is needed for the same reason as before: the
                                ' tile was just disabled at this position.
                                If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And ctrl4.Name <> "triangle56_3" Then
                                    triangle56_3.Enabled = 1
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left
                                    triangle56_3.Enabled = 1
                                    Exit Sub
                                End If


                            End If

                        End If
                    Next
                Next
            Next

            ' Second form: all checks for this orientation have passed, so the exercise rows are
            ' built from the anchor on the tile's right.
            If trg2 = 1 Then

                f_calculseul2 = New calculseul
                f_calculseul2.Show()

                ' Row one pairs the anchor's left-edge number (chiffre2g) with this tile's
                ' right-edge number (chiffre1d). The operation branches follow the same ordering
                ' rules as the first form.
                If operation = 1 Then

                    f_calculseul2.chiffre1.Text = chiffre2g
                    f_calculseul2.chiffre2.Text = chiffre1d
                    f_calculseul2.signe1.Text = "+"

                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            f_calculseul2.chiffre1.Text = chiffre2g
                            f_calculseul2.chiffre2.Text = chiffre1d
                        Else
                            f_calculseul2.chiffre1.Text = chiffre1d
                            f_calculseul2.chiffre2.Text = chiffre2g
                        End If
                        f_calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                f_calculseul2.chiffre1.Text = chiffre2g
                                f_calculseul2.chiffre2.Text = chiffre1d
                            Else
                                f_calculseul2.chiffre1.Text = chiffre1d
                                f_calculseul2.chiffre2.Text = chiffre2g
                            End If
                            f_calculseul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    f_calculseul2.chiffre1.Text = chiffre2g
                                    f_calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    f_calculseul2.chiffre1.Text = chiffre1d
                                    f_calculseul2.chiffre2.Text = chiffre2g
                                End If
                                f_calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row two pairs the left neighbour's right-edge number (chiffre3d) with this
                ' tile's left-edge number (chiffre1g).
                If trd2 = 1 Then
                    If operation = 1 Then
                        f_calculseul2.chiffre3.Text = chiffre3d
                        f_calculseul2.chiffre4.Text = chiffre1g
                        f_calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                f_calculseul2.chiffre3.Text = chiffre3d
                                f_calculseul2.chiffre4.Text = chiffre1g
                            Else
                                f_calculseul2.chiffre3.Text = chiffre1g
                                f_calculseul2.chiffre4.Text = chiffre3d
                            End If
                            f_calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    f_calculseul2.chiffre3.Text = chiffre3d
                                    f_calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    f_calculseul2.chiffre3.Text = chiffre1g
                                    f_calculseul2.chiffre4.Text = chiffre3d
                                End If
                                f_calculseul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        f_calculseul2.chiffre3.Text = chiffre3d
                                        f_calculseul2.chiffre4.Text = chiffre1g
                                    Else
                                        f_calculseul2.chiffre3.Text = chiffre1g
                                        f_calculseul2.chiffre4.Text = chiffre3d
                                    End If
                                    f_calculseul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row three is identical to the first form's: chiffre4h from the triangle below
                ' against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        f_calculseul2.chiffre5.Text = chiffre4h
                        f_calculseul2.chiffre6.Text = chiffre1b
                        f_calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                f_calculseul2.chiffre5.Text = chiffre4h
                                f_calculseul2.chiffre6.Text = chiffre1b
                            Else
                                f_calculseul2.chiffre5.Text = chiffre1b
                                f_calculseul2.chiffre6.Text = chiffre4h
                            End If
                            f_calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    f_calculseul2.chiffre5.Text = chiffre4h
                                    f_calculseul2.chiffre6.Text = chiffre1b
                                Else
                                    f_calculseul2.chiffre5.Text = chiffre1b
                                    f_calculseul2.chiffre6.Text = chiffre4h
                                End If
                                f_calculseul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        f_calculseul2.chiffre5.Text = chiffre4h
                                        f_calculseul2.chiffre6.Text = chiffre1b
                                    Else
                                        f_calculseul2.chiffre5.Text = chiffre1b
                                        f_calculseul2.chiffre6.Text = chiffre4h
                                    End If
                                    f_calculseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Placeholders and disabled boxes for edges with no neighbour, as in the first
                ' form.
                If trd2 = 0 Then
                    f_calculseul2.chiffre3.Text = "/"
                    f_calculseul2.chiffre4.Text = "/"
                    f_calculseul2.resultat2.Text = "/"
                    f_calculseul2.resultat2.Enabled = 0

                End If
                If trh2 = 0 Then
                    f_calculseul2.chiffre5.Text = "/"
                    f_calculseul2.chiffre6.Text = "/"
                    f_calculseul2.resultat3.Text = "/"
                    f_calculseul2.resultat3.Enabled = 0

                End If
                ' The total is blanked only when row one is the sole exercise.
                If trd2 = 0 And trh2 = 0 Then
                    f_calculseul2.total.Text = "/"
                    f_calculseul2.total.Enabled = 0
                End If
                ' Multiplier labels for each active row when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    f_calculseul2.m1.Text = nombrechiffre & " x"
                    f_calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f_calculseul2.m3.Text = nombrechiffre & " x"
                        f_calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f_calculseul2.m5.Text = nombrechiffre & " x"
                        f_calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Third orientation, tried only when neither side anchor was found: the tile sits one row
        ' (53 pixels) above a placed even triangle, whose "h" edge it touches.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = 0 And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The + 53 moves the comparison to the slot above the anchor.
                                ' Example: anchor Top 300, Left 120 and tile at Top 250, Left 125
                                ' gives 250 − 300 + 53 = 3 and 125 − 120 = 5, both inside ±10, so
                                ' the tile snaps to Top 247, Left 120.
                                If (triangle56_3.Top - ctrl.Top + 53 <= 10 And triangle56_3.Top - ctrl.Top + 53 >= -10 And triangle56_3.Left - ctrl.Left <= 10 And triangle56_3.Left - ctrl.Left >= -10) Then

                                    ' Only codes 3 and 4 are accepted for this anchor. Any other
                                    ' code rejects the drop and exits.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle56_3.Top = ctrl.Top - 53
                                        triangle56_3.Left = ctrl.Left
                                        triangle56_3.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed left neighbour exactly 30 pixels to the left, keyed on its right
            ' edge ("d") and limited to codes 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle56_3.Left - 30 = ctrl2.Left And triangle56_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed right neighbour exactly 30 pixels to the right, keyed on its left
            ' edge ("g") and accepting codes 1 to 4. A match stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle56_3.Left + 30 = ctrl3.Left And triangle56_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The exact-position overlap check against placed odd-suffixed triangles, repeated for
            ' this orientation.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then

                                If triangle56_3.Top = ctrl4.Top And triangle56_3.Left = ctrl4.Left And ctrl4.Name <> "triangle56_3" Then
                                    triangle56_3.Enabled = 1
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left
                                    triangle56_3.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Third form: row one pairs the lower anchor's number (chiffre2h) with this tile's
            ' bottom number (chiffre1b).
            If trg3 = 1 Then

                f_calculseul3 = New calculseul
                f_calculseul3.Show()
                If operation = 1 Then

                    f_calculseul3.chiffre1.Text = chiffre2h
                    f_calculseul3.chiffre2.Text = chiffre1b
                    f_calculseul3.signe1.Text = "+"

                Else
                    If operation = 2 Then

                        If chiffre2h > chiffre1b Then
                            f_calculseul3.chiffre1.Text = chiffre2h
                            f_calculseul3.chiffre2.Text = chiffre1b
                        Else
                            f_calculseul3.chiffre1.Text = chiffre1b
                            f_calculseul3.chiffre2.Text = chiffre2h
                        End If
                        f_calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                f_calculseul3.chiffre1.Text = chiffre2h
                                f_calculseul3.chiffre2.Text = chiffre1b
                            Else
                                f_calculseul3.chiffre1.Text = chiffre1b
                                f_calculseul3.chiffre2.Text = chiffre2h
                            End If
                            f_calculseul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    f_calculseul3.chiffre1.Text = chiffre2h
                                    f_calculseul3.chiffre2.Text = chiffre1b
                                Else
                                    f_calculseul3.chiffre1.Text = chiffre1b
                                    f_calculseul3.chiffre2.Text = chiffre2h
                                End If
                                f_calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row two uses chiffre3d, the left neighbour's right-edge number, against this
                ' tile's chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        f_calculseul3.chiffre3.Text = chiffre3d
                        f_calculseul3.chiffre4.Text = chiffre1g
                        f_calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                f_calculseul3.chiffre3.Text = chiffre3d
                                f_calculseul3.chiffre4.Text = chiffre1g
                            Else
                                f_calculseul3.chiffre3.Text = chiffre1g
                                f_calculseul3.chiffre4.Text = chiffre3d
                            End If
                            f_calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    f_calculseul3.chiffre3.Text = chiffre3d
                                    f_calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    f_calculseul3.chiffre3.Text = chiffre1g
                                    f_calculseul3.chiffre4.Text = chiffre3d
                                End If
                                f_calculseul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        f_calculseul3.chiffre3.Text = chiffre3d
                                        f_calculseul3.chiffre4.Text = chiffre1g
                                    Else
                                        f_calculseul3.chiffre3.Text = chiffre1g
                                        f_calculseul3.chiffre4.Text = chiffre3d
                                    End If
                                    f_calculseul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row three is filled only if trh3 is 1 and uses chiffre4h against chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        f_calculseul3.chiffre5.Text = chiffre4h
                        f_calculseul3.chiffre6.Text = chiffre1b
                        f_calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                f_calculseul3.chiffre5.Text = chiffre4h
                                f_calculseul3.chiffre6.Text = chiffre1b
                            Else
                                f_calculseul3.chiffre5.Text = chiffre1b
                                f_calculseul3.chiffre6.Text = chiffre4h
                            End If
                            f_calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    f_calculseul3.chiffre5.Text = chiffre4h
                                    f_calculseul3.chiffre6.Text = chiffre1b
                                Else
                                    f_calculseul3.chiffre5.Text = chiffre1b
                                    f_calculseul3.chiffre6.Text = chiffre4h
                                End If
                                f_calculseul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        f_calculseul3.chiffre5.Text = chiffre4h
                                        f_calculseul3.chiffre6.Text = chiffre1b
                                    Else
                                        f_calculseul3.chiffre5.Text = chiffre1b
                                        f_calculseul3.chiffre6.Text = chiffre4h
                                    End If
                                    f_calculseul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Placeholders and disabled boxes for this form's rows with no matching neighbour.
                If trd3 = 0 Then
                    f_calculseul3.chiffre3.Text = "/"
                    f_calculseul3.chiffre4.Text = "/"
                    f_calculseul3.resultat2.Text = "/"
                    f_calculseul3.resultat2.Enabled = 0

                End If
                If trh3 = 0 Then
                    f_calculseul3.chiffre5.Text = "/"
                    f_calculseul3.chiffre6.Text = "/"
                    f_calculseul3.resultat3.Text = "/"
                    f_calculseul3.resultat3.Enabled = 0

                End If
                ' The total is blanked only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    f_calculseul3.total.Text = "/"
                    f_calculseul3.total.Enabled = 0

                End If
                ' Multiplier labels for the active rows when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    f_calculseul3.m1.Text = nombrechiffre & " x"
                    f_calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f_calculseul3.m3.Text = nombrechiffre & " x"
                        f_calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f_calculseul3.m5.Text = nombrechiffre & " x"
                        f_calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Reached only when no check rejected the drop. Any successful orientation counts as one
        ' placed tile, and the running count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was found in any orientation, so the tile goes back to triangle56_2's
        ' position. It was never disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_3.Top = triangle56_2.Top
            triangle56_3.Left = triangle56_2.Left
        End If
    End Sub
End Class
