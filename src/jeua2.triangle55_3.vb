' Handles the release of the draggable tile triangle55_3 on the Panel1 board. A right release
' swaps it for triangle55_4. Any other release tries to snap it next to an already placed tile
' whose name ends in an even suffix. Three placements are tried in turn (right of a placed tile,
' then left of one, then above one), and the first that snaps sets trg1, trg2 or trg3. Each
' pairing is allowed or refused by a colour value from couleur_triangle, and chiffrage supplies
' the number kept for that side. A refused colour or an occupied slot sends the tile back to
' triangle55_2's position; an accepted drop opens a calculseul exercise form and raises the
' placed-tile counter.
Imports quaderen.My
Imports System.Runtime.InteropServices
Imports System.Convert
Imports System.Math

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every release whose button value is not 2 runs the whole placement logic, and the tile's
    ''' position at the moment of release is what the snap windows below test.
    ''' </summary>
    Private Sub triangle55_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_3.MouseUpEvent
        ' The right button hides this tile and brings triangle55_4 to the front in its place. The
        ' left button clears _mouseDown to end the drag. The placement checks below do not run after
        ' a right release.
        If (e.button = 2) Then
            triangle55_3.Visible = False
            triangle55_4.Visible = True
            triangle55_4.BringToFront()
            Exit Sub
        End If
        If (e.button = 1) Then
            _mouseDown = False
        End If


        ' All nine flags are cleared on each release so results from an earlier drop cannot carry
        ' into this one; the g flags record which placement snapped and the d and h flags record
        ' which extra neighbours matched.
        Module2.trg1 = 0
        Module2.trd1 = 0
        Module2.trh1 = 0
        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0
        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0

        ' The tile's own three side values are set to fixed numbers on every release; the form
        ' pairs each of them with a neighbour's value, for example chiffre1g against chiffre2d in
        ' the first placement.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 8


        ' First placement puts the tile to the right of a placed tile. Candidate names run from
        ' triangle1_2 to triangle61_6 over even suffixes only, 183 names in all, and each name is
        ' matched by scanning every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, and only those whose top lies
                        ' more than triangle1_1.Height above socle1's top, which leaves out tiles
                        ' resting down at socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_4 gives coul12_4d; the trailing letter picks which side's
                            ' colour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and the tests that follow
                            ' read couleur right after it.
                            couleur_triangle()

                            ' Snap window: Top and Left must both be within 10 px of the slot at
                            ' ctrl.Top, ctrl.Left + 30. Example: a placed tile at Left 100, Top
                            ' 200 and a drop at Left 136, Top 195 give differences 6 and -5, so
                            ' the tile snaps to Left 130, Top 200; a drop at Left 141 misses by
                            ' 11.
                            If (triangle55_3.Top - ctrl.Top <= 10 And triangle55_3.Top - ctrl.Top >= -10) And (triangle55_3.Left - (ctrl.Left + 30) <= 10 And triangle55_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour values 2 and 4 accept a tile on this side; any other
                                ' value refuses the drop outright instead of trying the other
                                ' placements.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the name in chiffre, and the value for
                                    ' this side is read from chiffred straight after.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters because the neighbour and
                                    ' overlap checks that follow compare positions with =, not
                                    ' with the 10 px window.
                                    triangle55_3.Top = ctrl.Top
                                    triangle55_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same state every
                                    ' search here uses to recognise placed tiles.
                                    triangle55_3.Enabled = False
                                    ' The scan carries on after a match; a later control that also
                                    ' falls inside the window would repeat these steps with its
                                    ' own values.
                                    trg1 = 1


                                Else
                                    ' A refused colour puts the tile back at triangle55_2's
                                    ' position and ends the handler, so the counter and form are
                                    ' skipped.
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    Exit Sub

                                End If
                            End If

                        End If

                    End If
                Next

            Next
        Next


        ' Second check of the first placement looks for a placed tile exactly 30 px to the right
        ' at the same Top. Example: a tile snapped at Left 130, Top 200 needs a neighbour at
        ' exactly Left 160, Top 200. No socle1 filter applies here.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g colour is read here, because its g side is the
                                ' one touching the snapped tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle55_3.Left + 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top) Then
                                    ' Values 1 to 4 are all accepted on this side; any other value
                                    ' refuses the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later shown against the tile's chiffre1d in
                                        ' the form's second row.
                                        chiffre3g = chiffreg

                                        ' trd1 turns on the second row of the form; if it stays 0
                                        ' that row is filled with slashes.
                                        trd1 = 1
                                    Else

                                        ' The tile was disabled when it snapped, so it is
                                        ' re-enabled here; otherwise it would sit back at the
                                        ' start still in the placed state.
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        triangle55_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Third check looks for a placed tile exactly 53 px below at the same Left and reads its h
        ' colour.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: a tile snapped at Top 200, Left 130 matches a placed
                                ' tile at Top 253, Left 130; Top 254 would not match.
                                If (triangle55_3.Top + 53 = ctrl3.Top And triangle55_3.Left = ctrl3.Left) Then
                                    ' Only values 3 and 4 accept the tile sitting on top; any
                                    ' other value refuses the drop.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is later shown against the tile's chiffre1b in
                                        ' the form's third row.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        triangle55_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If



        ' Overlap check over odd suffixes 1, 3 and 5: if a placed tile already sits at exactly the
        ' new position, the drop is undone. triangle55_3 itself has an odd suffix and is disabled
        ' after a snap, hence the name exclusion. This check runs whether or not the first
        ' placement matched.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_3") Then
                                ' Undoing here returns before the counter step, even when trg1 is
                                ' already 1.
                                triangle55_3.Enabled = True
                                triangle55_3.Top = triangle55_2.Top
                                triangle55_3.Left = triangle55_2.Left
                                triangle55_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' Only a first-placement snap builds the exercise, and each such release creates and shows
        ' a new calculseul form.
        If trg1 = 1 Then
            'resultat en bas dans la grille pour le calcul seul
            Dim frml As New calculseul
            ' The form is shown before its labels are filled, and each Text assignment below
            ' updates it in place.
            frml.Show()

            ' First row shows the neighbour's chiffre2d against the tile's chiffre1g. Operations 1
            ' and 3 keep a fixed or random order, while 2 and 4 put first the value that compares
            ' greater. Example: chiffre2d 3 and chiffre1g 5 under operation 2 show 5 - 3.
            If operation = 1 Then
                frml.chiffre1.Text = chiffre2d
                frml.chiffre2.Text = chiffre1g
                frml.signe1.Text = "+"


            ElseIf operation = 2 Then

                If chiffre2d > chiffre1g Then
                    frml.chiffre1.Text = chiffre2d
                    frml.chiffre2.Text = chiffre1g
                Else
                    frml.chiffre1.Text = chiffre1g
                    frml.chiffre2.Text = chiffre2d

                End If

                frml.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2; Randomize reseeds the generator from the system timer first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    frml.chiffre1.Text = chiffre2d
                    frml.chiffre2.Text = chiffre1g
                Else
                    frml.chiffre1.Text = chiffre1g
                    frml.chiffre2.Text = chiffre2d
                End If
                frml.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same greater-first order as subtraction, so 2 and 8 are shown
                ' as 8 : 2.
                If chiffre2d > chiffre1g Then
                    frml.chiffre1.Text = chiffre2d
                    frml.chiffre2.Text = chiffre1g
                Else
                    frml.chiffre1.Text = chiffre1g
                    frml.chiffre2.Text = chiffre2d

                End If

                frml.signe1.Text = ":"

            End If





            ' Second row is filled only when the right-hand neighbour matched, pairing chiffre3g
            ' with the tile's chiffre1d under the same per-operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then

                    frml.chiffre3.Text = chiffre3g
                    frml.chiffre4.Text = chiffre1d
                    frml.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        frml.chiffre3.Text = chiffre3g
                        frml.chiffre4.Text = chiffre1d

                    Else

                        frml.chiffre3.Text = chiffre1d
                        frml.chiffre4.Text = chiffre3g
                    End If

                    frml.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frml.chiffre3.Text = chiffre3g
                        frml.chiffre4.Text = chiffre1d
                    Else
                        frml.chiffre3.Text = chiffre1d
                        frml.chiffre4.Text = chiffre3g
                    End If
                    frml.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        frml.chiffre3.Text = chiffre3g
                        frml.chiffre4.Text = chiffre1d

                    Else
                        frml.chiffre3.Text = chiffre1d
                        frml.chiffre4.Text = chiffre3g
                    End If
                    frml.signe2.Text = ":"

                End If
            End If

            ' Third row pairs the value of the tile below, chiffre4h, with the tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    frml.chiffre5.Text = chiffre4h
                    frml.chiffre6.Text = chiffre1b
                    frml.signe3.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        frml.chiffre5.Text = chiffre4h
                        frml.chiffre6.Text = chiffre1b
                    Else

                        frml.chiffre5.Text = chiffre1b
                        frml.chiffre6.Text = chiffre4h
                    End If

                    frml.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frml.chiffre5.Text = chiffre4h
                        frml.chiffre6.Text = chiffre1b
                    Else
                        frml.chiffre5.Text = chiffre1b
                        frml.chiffre6.Text = chiffre4h
                    End If
                    frml.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        frml.chiffre5.Text = chiffre4h
                        frml.chiffre6.Text = chiffre1b
                    Else

                        frml.chiffre5.Text = chiffre1b
                        frml.chiffre6.Text = chiffre4h

                    End If
                    frml.signe3.Text = ":"
                End If
            End If


            ' Rows with no matching neighbour are blanked with "/" and their result box is
            ' disabled, so only real pairings can be answered.
            If trd1 = 0 Then
                frml.chiffre3.Text = "/"
                frml.chiffre4.Text = "/"
                frml.resultat2.Text = "/"
                frml.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                frml.chiffre5.Text = "/"
                frml.chiffre6.Text = "/"
                frml.resultat3.Text = "/"
                frml.resultat3.Enabled = False
            End If

            ' With neither extra row present the total box is blanked and disabled too, leaving a
            ' single calculation.
            If trd1 = 0 And trh1 = 0 Then

                frml.total.Text = "/"
                frml.total.Enabled = False
            End If




            ' When chiffremultiple is 1, each shown operand gets a label of nombrechiffre followed
            ' by " x"; rows two and three get it only when they are filled.
            If chiffremultiple = 1 Then

                frml.m1.Text = nombrechiffre & " x"
                frml.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    frml.m3.Text = nombrechiffre & " x"
                    frml.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    frml.m5.Text = nombrechiffre & " x"
                    frml.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement is tried only when the first did not snap and puts the tile to the left
        ' of a placed tile, at ctrl.Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The placed tile's g colour is read here, and values 1 to 4 are
                                ' accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same 10 px window, now centred on ctrl.Left - 30. Example: a
                                ' placed tile at Left 100, Top 200 accepts drops with Left 60 to
                                ' 80 and Top 190 to 210 and snaps them to Left 70, Top 200.
                                If (triangle55_3.Top - ctrl.Top <= 10 And triangle55_3.Top - ctrl.Top >= -10) And (triangle55_3.Left - (ctrl.Left - 30) <= 10 And triangle55_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_3.Top = ctrl.Top
                                        triangle55_3.Left = ctrl.Left - 30
                                        triangle55_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement.
                                        gauche = 1

                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' The extra neighbours for this placement are a tile exactly 30 px to the left (d
            ' colour, 2 or 4) and one exactly 53 px below (h colour, 3 or 4); either failing
            ' colour test undoes the drop.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle55_3.Left - 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later shown against the tile's
                                            ' chiffre1g in row two.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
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
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle55_3.Top + 53 = ctrl3.Top And triangle55_3.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same odd-suffix overlap check as the first placement, run here whatever trg2 ended
            ' as.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_3") Then
                                    triangle55_3.Enabled = True
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    triangle55_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' Builds a new calculseul form like the first placement, but row one pairs chiffre2g
            ' with the tile's chiffre1d and row two pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                'resultat en bas dans la grille pour le calcul seul
                Dim frml As New calculseul
                frml.Show()

                If operation = 1 Then
                    frml.chiffre1.Text = chiffre2g
                    frml.chiffre2.Text = chiffre1d
                    frml.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        frml.chiffre1.Text = chiffre2g
                        frml.chiffre2.Text = chiffre1d
                    Else

                        frml.chiffre1.Text = chiffre1d
                        frml.chiffre2.Text = chiffre2g

                    End If
                    frml.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frml.chiffre1.Text = chiffre2g
                        frml.chiffre2.Text = chiffre1d
                    Else
                        frml.chiffre1.Text = chiffre1d
                        frml.chiffre2.Text = chiffre2g

                    End If
                    frml.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        frml.chiffre1.Text = chiffre2g
                        frml.chiffre2.Text = chiffre1d
                    Else

                        frml.chiffre1.Text = chiffre1d
                        frml.chiffre2.Text = chiffre2g

                    End If
                    frml.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then

                        frml.chiffre3.Text = chiffre3d
                        frml.chiffre4.Text = chiffre1g
                        frml.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            frml.chiffre3.Text = chiffre3d
                            frml.chiffre4.Text = chiffre1g
                        Else

                            frml.chiffre3.Text = chiffre1g
                            frml.chiffre4.Text = chiffre3d
                        End If

                        frml.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frml.chiffre3.Text = chiffre3d
                            frml.chiffre4.Text = chiffre1g
                        Else
                            frml.chiffre3.Text = chiffre1g
                            frml.chiffre4.Text = chiffre3d
                        End If
                        frml.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            frml.chiffre3.Text = chiffre3d
                            frml.chiffre4.Text = chiffre1g
                        Else

                            frml.chiffre3.Text = chiffre1g
                            frml.chiffre4.Text = chiffre3d
                        End If
                        frml.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then

                        frml.chiffre5.Text = chiffre4h
                        frml.chiffre6.Text = chiffre1b
                        frml.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            frml.chiffre5.Text = chiffre4h
                            frml.chiffre6.Text = chiffre1b
                        Else

                            frml.chiffre5.Text = chiffre1b
                            frml.chiffre6.Text = chiffre4h
                        End If

                        frml.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frml.chiffre5.Text = chiffre4h
                            frml.chiffre6.Text = chiffre1b
                        Else
                            frml.chiffre5.Text = chiffre1b
                            frml.chiffre6.Text = chiffre4h
                        End If
                        frml.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            frml.chiffre5.Text = chiffre4h
                            frml.chiffre6.Text = chiffre1b
                        Else

                            frml.chiffre5.Text = chiffre1b
                            frml.chiffre6.Text = chiffre4h

                        End If
                        frml.signe3.Text = ":"
                    End If
                End If


                ' Unmatched rows are blanked and disabled exactly as in the first placement.
                If trd2 = 0 Then
                    frml.chiffre3.Text = "/"
                    frml.chiffre4.Text = "/"
                    frml.resultat2.Text = "/"
                    frml.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    frml.chiffre5.Text = "/"
                    frml.chiffre6.Text = "/"
                    frml.resultat3.Text = "/"
                    frml.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    frml.total.Text = "/"
                    frml.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    frml.m1.Text = nombrechiffre & " x"
                    frml.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        frml.m3.Text = nombrechiffre & " x"
                        frml.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        frml.m5.Text = nombrechiffre & " x"
                        frml.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third placement is tried only when neither side placement snapped and puts the tile
        ' above a placed tile, 53 px higher at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 moves the window to the slot above. Example: a placed
                                ' tile at Top 300, Left 100 accepts Top 237 to 257 and Left 90 to
                                ' 110, then snaps the tile to Top 247, Left 100.
                                If (triangle55_3.Top - ctrl.Top + 53 <= 10 And triangle55_3.Top - ctrl.Top + 53 >= -10) And (triangle55_3.Left - ctrl.Left <= 10 And triangle55_3.Left - ctrl.Left >= -10) Then
                                    ' The placed tile's h colour is tested, and only 3 and 4
                                    ' accept a tile on top.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh
                                        triangle55_3.Top = ctrl.Top - 53
                                        triangle55_3.Left = ctrl.Left
                                        triangle55_3.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle55_3.Top = triangle55_2.Top
                                        triangle55_3.Left = triangle55_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next

                Next
            Next

            ' Left neighbour check: a placed tile exactly 30 px to the left at the same Top, whose
            ' d colour must be 2 or 4.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle55_3.Left - 30 = ctrl2.Left And triangle55_3.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Right neighbour check: a placed tile exactly 30 px to the right at the same Top,
            ' whose g colour must be 1 to 4.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle55_3.Left + 30 = ctrl3.Left And triangle55_3.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            triangle55_3.Top = triangle55_2.Top
                                            triangle55_3.Left = triangle55_2.Left
                                            triangle55_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Odd-suffix overlap check once more, undoing the drop if the snapped slot is already
            ' occupied.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_3.Top = ctrl4.Top And triangle55_3.Left = ctrl4.Left And Not (ctrl4.Name = "triangle55_3") Then
                                    triangle55_3.Enabled = True
                                    triangle55_3.Top = triangle55_2.Top
                                    triangle55_3.Left = triangle55_2.Left
                                    triangle55_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Form for the third placement: row one pairs chiffre2h with the tile's chiffre1b, row
            ' two pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg3 = 1 Then
                'resultat en bas dans la grille pour le calcul seul
                Dim frml As New calculseul
                frml.Show()

                If operation = 1 Then
                    frml.chiffre1.Text = chiffre2h
                    frml.chiffre2.Text = chiffre1b
                    frml.signe1.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        frml.chiffre1.Text = chiffre2h
                        frml.chiffre2.Text = chiffre1b
                    Else

                        frml.chiffre1.Text = chiffre1b
                        frml.chiffre2.Text = chiffre2h
                    End If

                    frml.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frml.chiffre1.Text = chiffre2h
                        frml.chiffre2.Text = chiffre1b
                    Else
                        frml.chiffre1.Text = chiffre1b
                        frml.chiffre2.Text = chiffre2h
                    End If
                    frml.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        frml.chiffre1.Text = chiffre2h
                        frml.chiffre2.Text = chiffre1b
                    Else

                        frml.chiffre1.Text = chiffre1b
                        frml.chiffre2.Text = chiffre2h
                    End If

                    frml.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        frml.chiffre3.Text = chiffre3d
                        frml.chiffre4.Text = chiffre1g
                        frml.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            frml.chiffre3.Text = chiffre3d
                            frml.chiffre4.Text = chiffre1g
                        Else

                            frml.chiffre3.Text = chiffre1g
                            frml.chiffre4.Text = chiffre3d
                        End If

                        frml.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frml.chiffre3.Text = chiffre3d
                            frml.chiffre4.Text = chiffre1g
                        Else
                            frml.chiffre3.Text = chiffre1g
                            frml.chiffre4.Text = chiffre3d
                        End If
                        frml.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            frml.chiffre3.Text = chiffre3d
                            frml.chiffre4.Text = chiffre1g
                        Else

                            frml.chiffre3.Text = chiffre1g
                            frml.chiffre4.Text = chiffre3d
                        End If

                        frml.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        frml.chiffre5.Text = chiffre4h
                        frml.chiffre6.Text = chiffre1b
                        frml.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            frml.chiffre5.Text = chiffre4h
                            frml.chiffre6.Text = chiffre1b
                        Else

                            frml.chiffre5.Text = chiffre1b
                            frml.chiffre6.Text = chiffre4h
                        End If

                        frml.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frml.chiffre5.Text = chiffre4h
                            frml.chiffre6.Text = chiffre1b
                        Else
                            frml.chiffre5.Text = chiffre1b
                            frml.chiffre6.Text = chiffre4h
                        End If
                        frml.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            frml.chiffre5.Text = chiffre4h
                            frml.chiffre6.Text = chiffre1b
                        Else

                            frml.chiffre5.Text = chiffre1b
                            frml.chiffre6.Text = chiffre4h
                        End If
                        frml.signe3.Text = ":"

                    End If
                End If


                ' Unmatched rows and, when both are missing, the total are blanked and disabled as
                ' in the other placements.
                If trd3 = 0 Then
                    frml.chiffre3.Text = "/"
                    frml.chiffre4.Text = "/"
                    frml.resultat2.Text = "/"
                    frml.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    frml.chiffre5.Text = "/"
                    frml.chiffre6.Text = "/"
                    frml.resultat3.Text = "/"
                    frml.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    frml.total.Text = "/"
                    frml.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    frml.m1.Text = nombrechiffre & " x"
                    frml.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        frml.m3.Text = nombrechiffre & " x"
                        frml.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        frml.m5.Text = nombrechiffre & " x"
                        frml.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If



        ' The counter rises by one for each accepted drop; paths that undid the drop left through
        ' Exit Sub earlier and never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteur shows the running total, and compteurtriangle is not reset anywhere in this
            ' handler.
            compteur.Text = compteurtriangle
        End If

        ' A release that fell in no placement window returns the tile to triangle55_2's position
        ' and leaves its Enabled state as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
        triangle55_3.Top = triangle55_2.Top
        triangle55_3.Left = triangle55_2.Left
        End If

    End Sub

End Class
