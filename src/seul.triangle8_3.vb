' Handles the release of the draggable tile triangle8_3 on Panel1. It tries to snap the tile next
' to a tile already placed, checks the colour codes of the edges that touch, and, when the snap is
' kept, opens a calculseul form with one arithmetic line for each pair of touching edges. Placed
' tiles are recognised by being disabled. Neighbours are found by rebuilding names of the form
' "triangleN_M" and scanning Panel1.Controls. Data moves through shared fields: couleur1 goes into
' Couleur_triangle and couleur comes out; chiffre goes into chiffrage and chiffred, chiffreg or
' chiffreh comes out; operation, chiffremultiple and nombrechiffre shape the form. Three
' placements are tried in a fixed order (right of a tile, left of a tile, above a tile), each
' later one only when the earlier ones found no anchor, and every rejected drop puts the tile back
' on triangle8_2's position.
Partial Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once for each mouse release on triangle8_3 and takes the control's current Top and Left
    ''' as the drop point. Every rejection path moves the tile back to triangle8_2's Top and Left,
    ''' so triangle8_2 works as this tile's home slot; an accepted drop leaves the tile disabled at
    ''' an exact offset from its anchor.
    ''' </summary>
    Private Sub triangle8_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_3.MouseUpEvent

        ' A right click hides this tile and shows triangle8_4 in front in its place. The rest of the
        ' handler does not run for triangle8_3.
        If e.button = 2 Then
            triangle8_3.Visible =  False
            triangle8_4.Visible = True
            triangle8_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; any other button value except 2, which left
        ' above, leaves the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, for each attempt (1 = dropped right of a tile, 2 = left of a
        ' tile, 3 = above a tile), whether an anchor (trg), a side neighbour (trd) and a vertical
        ' neighbour (trh) were matched. They are not declared in this handler, so they outlive it
        ' and must be cleared on every release, otherwise matches from an earlier drop would fill
        ' this drop's form.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        
        ' Fixed numbers on this tile's own edges: g is its left edge, d its right edge and b its
        ' lower edge. Each line of the form pairs one of these with the number read from the
        ' touching edge of a neighbour, for example an anchor's d edge with chiffre1g = 7.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 2

        ' First attempt: look for a placed anchor that this tile was dropped just to the right of.
        ' The candidates are the even-indexed names triangleA_2, _4 and _6 for A from 1 to 61. A
        ' name with no matching control simply finds nothing. The scan does not stop at a match,
        ' so every candidate is visited unless an Exit Sub ends the handler.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                '_____________________________________________________________________tourné à droite
                Triangle = "triangle" & a & "_" & b
                ' Every Panel1 control is compared against each of the 183 rebuilt names (61 × 3),
                ' so the cost of the scan grows with names times controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed. The Top test keeps only tiles whose
                        ' Top lies more than one triangle1_1 height above socle1's Top; with
                        ' socle1.Top = 500 and a height of 50, only tiles with Top below 450
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key "coul12_4d". Couleur_triangle reads
                            ' couleur1 and the code then reads couleur, so couleur1 must be set
                            ' before the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Couleur_triangle()
                            ' Snap window of 10 px each way around the slot 30 px right of the
                            ' anchor at the same Top. Example: anchor at Left 100, Top 200; a drop
                            ' at Left 125, Top 206 gives 125 - 130 = -5 and 206 - 200 = 6, both
                            ' inside the window, so the tile snaps to Left 130, Top 200.
                            If triangle8_3.Top - ctrl.Top <= 10 And triangle8_3.Top - ctrl.Top >= -10 And triangle8_3.Left - (ctrl.Left + 30) <= 10 And triangle8_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right edge must carry colour 1, or colour 4, which
                                ' every edge check in this handler also accepts. A mismatch sends
                                ' the tile home and ends the handler, so no form opens and the
                                ' counter is left as it was.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage works from chiffre in the same way
                                    ' Couleur_triangle works from couleur1. The value it leaves in
                                    ' chiffred is kept in chiffre2d as the anchor's number for the
                                    ' first line of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is what lets the later checks,
                                    ' which compare coordinates exactly, line up with this
                                    ' position.
                                    triangle8_3.Top = ctrl.Top
                                    triangle8_3.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed. That makes it a
                                    ' candidate in other tiles' scans and a target of the overlap
                                    ' guard below.
                                    triangle8_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Enabled is not touched in this branch, whereas the neighbour
                                    ' checks below, which run after the snap disabled the tile,
                                    ' set it back to True.
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' With the tile snapped, look for a second placed tile directly to its right. No tolerance
        ' is used here: the neighbour must sit exactly 30 px to the right at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    Triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' For this neighbour the g edge is read, since that is the edge
                                ' touching this tile's d edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Couleur_triangle()

                                If triangle8_3.Left + 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then
                                    ' The neighbour's edge must carry colour 2 or 4. A match
                                    ' stores its number in chiffre3g for the second line of the
                                    ' form. A mismatch undoes the snap, re-enables the tile (the
                                    ' snap disabled it) and leaves without opening a form.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        triangle8_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Vertical check for this attempt: a placed tile exactly 53 px lower at the same Left,
        ' whose h edge must carry colour 3 or 4. Its number goes to chiffre4h for the third line,
        ' and a mismatch again undoes the snap and leaves.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    Triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Couleur_triangle()
                                If triangle8_3.Top + 53 = ctrl3.Top And triangle8_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        triangle8_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        
        '_____________________________________________________________________________________la case retrouvé revient à sa position initiale
        For h = 1 To 61 Step 1
            ' Overlap guard: the odd-indexed tiles triangleH_1, _3 and _5 are checked, and if a
            ' placed one sits at exactly this tile's Top and Left, the drop is refused. The name
            ' test matters because triangle8_3 is itself odd-indexed and, once snapped, is
            ' disabled at those same coordinates; without it every successful snap would match
            ' itself and be undone. The guard runs even when no anchor was found.
            For i = 1 To 5 Step 2
                Triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.Name <> "triangle8_3" Then
                                triangle8_3.Enabled = True
                                triangle8_3.Top = triangle8_2.Top
                                triangle8_3.Left = triangle8_2.Left
                                triangle8_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '__________________________________________________________________________________fin_du_déplacement__________________________________________________


        If trg1 = 1 Then
            ' Each accepted attempt opens a new calculseul form. The reference is local, so this
            ' handler cannot reach the form again after it returns. Timer2 is started and valide
            ' is set to "1" at the same time.
            dim calculterain as calculseul = New calculseul
            calculterain.Show()
            Timer2.Enabled = True

            valide.Text = "1"

            ' operation selects the exercise type: 1 shows the pair as a sum, 2 as a difference, 3
            ' as a product and 4 as a division. Any other value leaves chiffre1, chiffre2 and
            ' signe1 as calculseul created them.
            If operation = 1 Then

                calculterain.chiffre1.Text = chiffre2d
                calculterain.chiffre2.Text = chiffre1g
                calculterain.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction, whichever value compares greater goes first. With chiffre2d = 3
                ' and chiffre1g = 7 the line reads 7 - 3.
                If chiffre2d > chiffre1g Then
                    calculterain.chiffre1.Text = chiffre2d
                    calculterain.chiffre2.Text = chiffre1g
                Else
                    calculterain.chiffre1.Text = chiffre1g
                    calculterain.chiffre2.Text = chiffre2d
                End If
                calculterain.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' The order of the factors is random. Rnd returns a value in [0, 1), so 2 * Rnd()
                ' + 1 lies in [1, 3), and Int gives 1 or 2 with about equal chance; 1 puts the
                ' anchor's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculterain.chiffre1.Text = chiffre2d
                    calculterain.chiffre2.Text = chiffre1g
                Else
                    calculterain.chiffre1.Text = chiffre1g
                    calculterain.chiffre2.Text = chiffre2d
                End If
                calculterain.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same greater-first order as subtraction. With an anchor number
                ' of 1 and chiffre1g = 7 the line reads 7 : 1.
                If chiffre2d > chiffre1g Then
                    calculterain.chiffre1.Text = chiffre2d
                    calculterain.chiffre2.Text = chiffre1g
                Else
                    calculterain.chiffre1.Text = chiffre1g
                    calculterain.chiffre2.Text = chiffre2d
                End If
                calculterain.signe1.Text = ":"

            End If

            ' The second line pairs the right neighbour's chiffre3g with this tile's d edge
            ' (chiffre1d = 1) and follows the same operation rules as the first line.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculterain.chiffre3.Text = chiffre3g
                    calculterain.chiffre4.Text = chiffre1d
                    calculterain.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculterain.chiffre3.Text = chiffre3g
                        calculterain.chiffre4.Text = chiffre1d
                    Else
                        calculterain.chiffre3.Text = chiffre1d
                        calculterain.chiffre4.Text = chiffre3g
                    End If
                    calculterain.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculterain.chiffre3.Text = chiffre3g
                        calculterain.chiffre4.Text = chiffre1d
                    Else
                        calculterain.chiffre3.Text = chiffre1d
                        calculterain.chiffre4.Text = chiffre3g
                    End If
                    calculterain.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculterain.chiffre3.Text = chiffre3g
                        calculterain.chiffre4.Text = chiffre1d
                    Else
                        calculterain.chiffre3.Text = chiffre1d
                        calculterain.chiffre4.Text = chiffre3g
                    End If
                    calculterain.signe2.Text = ":"

                End If
            End If

            ' The third line pairs the lower tile's chiffre4h with this tile's b edge (chiffre1b =
            ' 2).
            If trh1 = 1 Then

                If operation = 1 Then

                    calculterain.chiffre5.Text = chiffre4h
                    calculterain.chiffre6.Text = chiffre1b
                    calculterain.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculterain.chiffre5.Text = chiffre4h
                        calculterain.chiffre6.Text = chiffre1b
                    Else
                        calculterain.chiffre5.Text = chiffre1b
                        calculterain.chiffre6.Text = chiffre4h
                    End If
                    calculterain.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculterain.chiffre5.Text = chiffre4h
                        calculterain.chiffre6.Text = chiffre1b
                    Else
                        calculterain.chiffre5.Text = chiffre1b
                        calculterain.chiffre6.Text = chiffre4h
                    End If
                    calculterain.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculterain.chiffre5.Text = chiffre4h
                        calculterain.chiffre6.Text = chiffre1b
                    Else
                        calculterain.chiffre5.Text = chiffre1b
                        calculterain.chiffre6.Text = chiffre4h
                    End If
                    calculterain.signe3.Text = ":"

                End If

            End If

            ' A line with no matched neighbour is filled with "/" and its answer box is disabled,
            ' so only the lines that are shown accept input.
            If trd1 = 0 Then
                calculterain.chiffre3.Text = "/"
                calculterain.chiffre4.Text = "/"
                calculterain.resultat2.Text = "/"
                calculterain.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculterain.chiffre5.Text = "/"
                calculterain.chiffre6.Text = "/"
                calculterain.resultat3.Text = "/"
                calculterain.resultat3.Enabled = False
            End If

            ' The total box is blanked and disabled only when both extra lines are unused, which
            ' leaves just the first exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculterain.total.Text = "/"
                calculterain.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each number of a used line gets the prefix nombrechiffre
            ' followed by " x" (for example "3 x" when nombrechiffre is 3). m1 and m2 are always
            ' set in this case; m3 to m6 are set only for matched lines.
            If chiffremultiple = 1 Then
                calculterain.m1.Text = nombrechiffre & " x"
                calculterain.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculterain.m3.Text = nombrechiffre & " x"
                    calculterain.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculterain.m5.Text = nombrechiffre & " x"
                    calculterain.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If

        ' Second attempt, reached only when no anchor was found to the left: the mirror case,
        ' where the tile was dropped just left of a placed tile. The same placed and above-socle1
        ' filter applies. The anchor's g edge is read, and the slot lies 30 px left of it; with
        ' the anchor at Left 100 the slot is 70, accepted for drops with Left from 60 to 80.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    Triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Couleur_triangle()
                                If triangle8_3.Top - ctrl.Top <= 10 And triangle8_3.Top - ctrl.Top >= -10 And triangle8_3.Left - (ctrl.Left - 30) <= 10 And triangle8_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-edge number goes to chiffre2g. gauche
                                        ' is set to 1 only on this path.
                                        chiffre2g = chiffreg
                                        triangle8_3.Top = ctrl.Top
                                        triangle8_3.Left = ctrl.Left - 30
                                        ' Once the tile is disabled here, the failure branches of
                                        ' the neighbour checks below re-enable it before sending
                                        ' it home.
                                        triangle8_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The side neighbour for this attempt is a tile exactly 30 px left of the snapped
            ' tile. Its d edge is read, it must carry colour 1 or 4, and its number is stored in
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        Triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Couleur_triangle()
                                    If triangle8_3.Left - 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Vertical check as in the first attempt: a tile exactly 53 px lower at the same Left,
            ' whose h edge must carry colour 3 or 4, with its number going into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        Triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Couleur_triangle()
                                    If triangle8_3.Top + 53 = ctrl3.Top And triangle8_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same overlap guard as above. It runs whether or not this attempt snapped, so a
            ' tile left exactly on a placed odd-indexed tile's spot is also sent home.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    Triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.Name <> "triangle8_3" Then
                                    triangle8_3.Enabled = True
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    triangle8_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the left-side attempt. The first line pairs the anchor's chiffre2g with
            ' this tile's d edge (chiffre1d), the second pairs the left neighbour's chiffre3d with
            ' this tile's g edge (chiffre1g), and the third pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculterain as calculseul = New calculseul()
                calculterain.Show()
                Timer2.Enabled = True

                valide.Text = "1"


                ' The operation rules match the first form: + keeps the given order, - and : put
                ' the greater value first, and x picks the order at random.
                If operation = 1 Then

                    calculterain.chiffre1.Text = chiffre2g
                    calculterain.chiffre2.Text = chiffre1d
                    calculterain.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calculterain.chiffre1.Text = chiffre2g
                        calculterain.chiffre2.Text = chiffre1d
                    Else
                        calculterain.chiffre1.Text = chiffre1d
                        calculterain.chiffre2.Text = chiffre2g
                    End If
                    calculterain.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculterain.chiffre1.Text = chiffre2g
                        calculterain.chiffre2.Text = chiffre1d
                    Else
                        calculterain.chiffre1.Text = chiffre1d
                        calculterain.chiffre2.Text = chiffre2g
                    End If
                    calculterain.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculterain.chiffre1.Text = chiffre2g
                        calculterain.chiffre2.Text = chiffre1d
                    Else
                        calculterain.chiffre1.Text = chiffre1d
                        calculterain.chiffre2.Text = chiffre2g
                    End If
                    calculterain.signe1.Text = ":"

                End If

                ' Filled only when the left neighbour matched; otherwise the "/" blanking below
                ' takes over.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calculterain.chiffre3.Text = chiffre3d
                        calculterain.chiffre4.Text = chiffre1g
                        calculterain.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculterain.chiffre3.Text = chiffre3d
                            calculterain.chiffre4.Text = chiffre1g
                        Else
                            calculterain.chiffre3.Text = chiffre1g
                            calculterain.chiffre4.Text = chiffre3d
                        End If
                        calculterain.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculterain.chiffre3.Text = chiffre3d
                            calculterain.chiffre4.Text = chiffre1g
                        Else
                            calculterain.chiffre3.Text = chiffre1g
                            calculterain.chiffre4.Text = chiffre3d
                        End If
                        calculterain.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculterain.chiffre3.Text = chiffre3d
                            calculterain.chiffre4.Text = chiffre1g
                        Else
                            calculterain.chiffre3.Text = chiffre1g
                            calculterain.chiffre4.Text = chiffre3d
                        End If
                        calculterain.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        calculterain.chiffre5.Text = chiffre4h
                        calculterain.chiffre6.Text = chiffre1b
                        calculterain.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculterain.chiffre5.Text = chiffre4h
                            calculterain.chiffre6.Text = chiffre1b
                        Else
                            calculterain.chiffre5.Text = chiffre1b
                            calculterain.chiffre6.Text = chiffre4h
                        End If
                        calculterain.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculterain.chiffre5.Text = chiffre4h
                            calculterain.chiffre6.Text = chiffre1b
                        Else
                            calculterain.chiffre5.Text = chiffre1b
                            calculterain.chiffre6.Text = chiffre4h
                        End If
                        calculterain.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculterain.chiffre5.Text = chiffre4h
                            calculterain.chiffre6.Text = chiffre1b
                        Else
                            calculterain.chiffre5.Text = chiffre1b
                            calculterain.chiffre6.Text = chiffre4h
                        End If
                        calculterain.signe3.Text = ":"

                    End If

                End If

                ' Unused lines and the total are blanked with the same rules as in the first form.
                If trd2 = 0 Then
                    calculterain.chiffre3.Text = "/"
                    calculterain.chiffre4.Text = "/"
                    calculterain.resultat2.Text = "/"
                    calculterain.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculterain.chiffre5.Text = "/"
                    calculterain.chiffre6.Text = "/"
                    calculterain.resultat3.Text = "/"
                    calculterain.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculterain.total.Text = "/"
                    calculterain.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculterain.m1.Text = nombrechiffre & " x"
                    calculterain.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculterain.m3.Text = nombrechiffre & " x"
                        calculterain.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculterain.m5.Text = nombrechiffre & " x"
                        calculterain.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' Third attempt, reached only when neither side attempt found an anchor: the tile was
        ' dropped just above a placed tile. The Top test accepts drops whose Top lies between
        ' ctrl.Top - 63 and ctrl.Top - 43, and the Left test accepts drops within 10 px of the
        ' anchor's Left. The anchor's h edge is read and must carry colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    Triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Couleur_triangle()
                                If triangle8_3.Top - ctrl.Top + 53 <= 10 And triangle8_3.Top - ctrl.Top + 53 >= -10 And triangle8_3.Left - ctrl.Left <= 10 And triangle8_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is placed 53 px above the anchor at the
                                        ' anchor's exact Left. An anchor at Top 300, Left 120 puts
                                        ' the tile at Top 247, Left 120.
                                        triangle8_3.Top = ctrl.Top - 53
                                        triangle8_3.Left = ctrl.Left
                                        triangle8_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Side checks for the tile placed above: first a tile exactly 30 px to the left, whose
            ' d edge must carry colour 1 or 4, with its number going into chiffre3d. Both this
            ' check and the next one set trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        Triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Couleur_triangle()
                                    If triangle8_3.Left - 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next, a tile exactly 30 px to the right, whose g edge must carry colour 2 or 4. As
            ' elsewhere, a mismatch undoes the snap, re-enables the tile and leaves.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        Triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Couleur_triangle()
                                    If triangle8_3.Left + 30 = ctrl3.Left And triangle8_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard again, so a snap onto a spot already held by a placed
            ' odd-indexed tile is undone before any form opens.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    Triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.Name <> "triangle8_3" Then
                                    triangle8_3.Enabled = True
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    triangle8_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the above-anchor attempt. The first line pairs the anchor's chiffre2h with
            ' this tile's b edge (chiffre1b), and the second line pairs chiffre3d with this tile's
            ' g edge (chiffre1g).
            If trg3 = 1 Then
                Dim calculterain as calculseul = New calculseul()
                calculterain.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then

                    calculterain.chiffre1.Text = chiffre2h
                    calculterain.chiffre2.Text = chiffre1b
                    calculterain.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculterain.chiffre1.Text = chiffre2h
                        calculterain.chiffre2.Text = chiffre1b
                    Else
                        calculterain.chiffre1.Text = chiffre1b
                        calculterain.chiffre2.Text = chiffre2h
                    End If
                    calculterain.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculterain.chiffre1.Text = chiffre2h
                        calculterain.chiffre2.Text = chiffre1b
                    Else
                        calculterain.chiffre1.Text = chiffre1b
                        calculterain.chiffre2.Text = chiffre2h
                    End If
                    calculterain.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculterain.chiffre1.Text = chiffre2h
                        calculterain.chiffre2.Text = chiffre1b
                    Else
                        calculterain.chiffre1.Text = chiffre1b
                        calculterain.chiffre2.Text = chiffre2h
                    End If
                    calculterain.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        calculterain.chiffre3.Text = chiffre3d
                        calculterain.chiffre4.Text = chiffre1g
                        calculterain.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculterain.chiffre3.Text = chiffre3d
                            calculterain.chiffre4.Text = chiffre1g
                        Else
                            calculterain.chiffre3.Text = chiffre1g
                            calculterain.chiffre4.Text = chiffre3d
                        End If
                        calculterain.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculterain.chiffre3.Text = chiffre3d
                            calculterain.chiffre4.Text = chiffre1g
                        Else
                            calculterain.chiffre3.Text = chiffre1g
                            calculterain.chiffre4.Text = chiffre3d
                        End If
                        calculterain.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculterain.chiffre3.Text = chiffre3d
                            calculterain.chiffre4.Text = chiffre1g
                        Else
                            calculterain.chiffre3.Text = chiffre1g
                            calculterain.chiffre4.Text = chiffre3d
                        End If
                        calculterain.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        calculterain.chiffre5.Text = chiffre4h
                        calculterain.chiffre6.Text = chiffre1b
                        calculterain.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculterain.chiffre5.Text = chiffre4h
                            calculterain.chiffre6.Text = chiffre1b
                        Else
                            calculterain.chiffre5.Text = chiffre1b
                            calculterain.chiffre6.Text = chiffre4h
                        End If
                        calculterain.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculterain.chiffre5.Text = chiffre4h
                            calculterain.chiffre6.Text = chiffre1b
                        Else
                            calculterain.chiffre5.Text = chiffre1b
                            calculterain.chiffre6.Text = chiffre4h
                        End If
                        calculterain.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculterain.chiffre5.Text = chiffre4h
                            calculterain.chiffre6.Text = chiffre1b
                        Else
                            calculterain.chiffre5.Text = chiffre1b
                            calculterain.chiffre6.Text = chiffre4h
                        End If
                        calculterain.signe3.Text = ":"

                    End If

                End If

                ' Unused lines and the total are blanked with the same rules as in the other two
                ' forms.
                If trd3 = 0 Then
                    calculterain.chiffre3.Text = "/"
                    calculterain.chiffre4.Text = "/"
                    calculterain.resultat2.Text = "/"
                    calculterain.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculterain.chiffre5.Text = "/"
                    calculterain.chiffre6.Text = "/"
                    calculterain.resultat3.Text = "/"
                    calculterain.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculterain.total.Text = "/"
                    calculterain.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculterain.m1.Text = nombrechiffre & " x"
                    calculterain.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculterain.m3.Text = nombrechiffre & " x"
                        calculterain.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculterain.m5.Text = nombrechiffre & " x"
                        calculterain.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' The placed-tile counter goes up by one for each accepted drop, whichever attempt
        ' succeeded, and compteur shows the new value. Drops refused by a colour or overlap check
        ' have already left through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop near no anchor ends here with every flag still 0, and the tile returns to
        ' triangle8_2's position instead of staying where it was released.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_3.Top = triangle8_2.Top
            triangle8_3.Left = triangle8_2.Left
        End If

    End Sub
End Class
