' Handles mouse release on tile triangle40_1: it tries to snap the tile beside a placed tile,
' matches edge colours, checks for overlap, and then opens a calculseul form with arithmetic
' exercises built from the matched edge numbers. Three attempts run in turn: first to the right of
' an anchor tile, then to its left, then above it. Each later attempt runs only while no earlier
' one has snapped, so at most one form opens per release. The tile's home position is always taken
' from triangle40_2, and the tile goes back there when a colour rule fails, when it overlaps a
' placed tile, or when nothing snaps. The method shares many class fields (flags, edge numbers,
' colour codes) with couleur_triangle and chiffrage, which communicate only through those fields.
Partial Public Class seul
    ''' <summary>
    ''' Each colour check sets couleur1 (or chiffre) to a key such as "coul12_4d", calls a helper,
    ''' then reads couleur (or chiffreg/chiffred/chiffreh) from the class fields. The helper calls
    ''' must stay right before the reads, because the fields are overwritten on every iteration.
    ''' </summary>
    Private Sub triangle40_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_1.MouseUpEvent


        ' Button 2 is the right button: the tile is swapped for triangle40_2. The placement checks
        ' below do not run for triangle40_1 after the swap.
        If e.button = 2 Then
            triangle40_1.Visible = 0
            triangle40_2.Visible = 255
            triangle40_2.BringToFront()
            Exit Sub
        End If
        ' A left-button release clears _mouseDown. Any button other than 2, including the left,
        ' then goes through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = 0

        End If

        ' The nine flags are cleared on every release. trgN marks that attempt N snapped to an
        ' anchor, trdN a matching side neighbour, and trhN a matching neighbour in the row below.
        ' Later blocks branch only on these flags, so stale values from a previous drop would open
        ' the wrong exercises.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed numbers for this tile. chiffre1g is paired with a neighbour's "d"
        ' number, chiffre1d with a "g" number and chiffre1b with an "h" number when the exercises
        ' are written.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1b = 8

        ' Candidate anchors are triangle1_2 up to triangle61_6, even suffixes only (2, 4, 6),
        ' giving 183 names. Each name is matched by scanning every control in Panel1, so the cost
        ' grows with 183 times the panel's control count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = 0 serves as the "already placed" marker, since this method
                        ' also sets it on triangle40_1 when it snaps. Only anchors above the line
                        ' one tile-height over socle1 count in this first pass.
                        If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix and
                            ' keeps the rest. For example, "triangle12_4" yields "12_4", so
                            ' couleur1 becomes "coul12_4d", the key for that tile's "d" edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts as near when the tile is within 10 pixels on both
                            ' axes of the spot 30 pixels right of the anchor. For example, an
                            ' anchor at Left 100, Top 200 accepts a drop at Left 125..140 and Top
                            ' 190..210. Later anchors in the scan are compared against the
                            ' position after any snap made here.
                            If (triangle40_1.Top - ctrl.Top <= 10 And triangle40_1.Top - ctrl.Top >= -10 And triangle40_1.Left - (ctrl.Left + 30) <= 10 And triangle40_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' On a "d" edge, couleur 1 or 4 is accepted. Across this method, 4
                                ' passes on every edge type (d, g and h), while 1, 3 and 2 each
                                ' pass on one type only.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage reads chiffre and leaves the edge number in
                                    ' chiffred. That number is copied out at once because the next
                                    ' chiffrage call overwrites it.
                                    chiffre2d = chiffred
                                    ' The snap places the tile exactly: the same Top as the anchor
                                    ' and Left + 30. The neighbour tests below then use exact
                                    ' equality rather than the 10-pixel tolerance.
                                    triangle40_1.Top = ctrl.Top
                                    triangle40_1.Left = ctrl.Left + 30
                                    ' Marks triangle40_1 as placed, so other tiles' handlers and
                                    ' this method's own overlap scan treat it as an occupied tile.
                                    triangle40_1.Enabled = 0

                                    trg1 = 1
                                Else
                                    ' A colour mismatch against a near anchor sends the tile home
                                    ' and ends the handler. No form opens, the counter is not
                                    ' incremented and the later attempts do not run.
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Once snapped to the right of an anchor, the tile's other right-hand side must match any
        ' placed tile standing exactly 30 pixels further right.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            ' Any placed even-suffix tile is considered here; unlike the anchor
                            ' search, the socle1 height limit is not applied.
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match: the neighbour must sit at triangle40_1.Left + 30 on
                                ' the same Top. The snap above makes exact pixel alignment
                                ' possible.
                                If triangle40_1.Left + 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then
                                    ' The neighbour's "g" edge faces the tile, so couleur 3 or 4
                                    ' is accepted; any other value undoes the placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored as chiffre3g and later paired with chiffre1d as
                                        ' the second exercise; trd1 turns that exercise on.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Undoing the placement restores both the home position
                                        ' and Enabled = 1, so the tile is no longer treated as
                                        ' placed.
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        triangle40_1.Enabled = 1

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


        End If

        ' Third check for the right-side placement: a placed tile exactly 53 pixels lower in the
        ' same column must show an "h" colour of 2 or 4.
        If trg1 = 1 Then
            'operations tri hauts
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The offset of 53 pixels is the vertical step between rows used
                                ' throughout this method; the third attempt uses the same step
                                ' upward when it places the tile above an anchor.
                                If triangle40_1.Top + 53 = ctrl3.Top And triangle40_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The matched "h" number goes to chiffre4h and is later
                                        ' paired with chiffre1b as the third exercise.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left
                                        triangle40_1.Enabled = 1

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        'ablement 

        For h = 1 To 61
            ' The overlap scan covers odd-suffix tiles (1, 3, 5), the family triangle40_1 belongs
            ' to. Its own name is excluded in the test below, because otherwise the tile would
            ' always match itself.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = 0 Then

                            ' An overlap needs an exact match of Top and Left with another placed
                            ' odd tile. When no snap happened, this compares against the raw drop
                            ' position.
                            If (triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1") Then


                                ' Overlapping undoes everything, including any neighbour matches
                                ' found above, and exits before the form or the counter is
                                ' touched.
                                triangle40_1.Enabled = 1
                                triangle40_1.Top = triangle40_2.Top
                                triangle40_1.Left = triangle40_2.Left
                                triangle40_1.Enabled = 1

                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Reached only after every colour and overlap check passed. The flags decide which of the
        ' three exercise rows are filled.
        If trg1 = 1 Then

            ' A new calculseul form is created and shown on each successful placement. Its
            ' chiffre, signe, resultat, total and m controls are filled after Show, so they change
            ' while the form is already visible.
            Dim t1 = New calculseul


            t1.Show()
            ' Timer2 is started and valide is set to "1" on every successful placement, before the
            ' exercise fields are filled.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves the first row's numbers and sign unset.
            If operation = 1 Then
                t1.chiffre1.Text = chiffre2d
                t1.chiffre2.Text = chiffre1g
                t1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. For example, chiffre2d 5 and
                ' chiffre1g 8 fail 5 > 8, so the row reads 8 - 5. The same ordering is used for
                ' division below.
                If chiffre2d > chiffre1g Then
                    t1.chiffre1.Text = chiffre2d
                    t1.chiffre2.Text = chiffre1g
                Else
                    t1.chiffre1.Text = chiffre1g
                    t1.chiffre2.Text = chiffre2d
                End If
                t1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the clock, and Rnd returns a value in [0, 1). 2 * Rnd() +
                ' 1 then lies in [1, 3), and Int gives 1 or 2: for example, Rnd 0.7 gives 2.4, so
                ' mul is 2. This means multiplication shows its two factors in a random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    t1.chiffre1.Text = chiffre2d
                    t1.chiffre2.Text = chiffre1g
                Else
                    t1.chiffre1.Text = chiffre1g
                    t1.chiffre2.Text = chiffre2d

                End If
                t1.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. The order is only
                ' decided by comparing the two numbers; nothing here checks for a zero divisor or
                ' for exact divisibility.
                If chiffre2d > chiffre1g Then
                    t1.chiffre1.Text = chiffre2d
                    t1.chiffre2.Text = chiffre1g
                Else
                    t1.chiffre1.Text = chiffre1g
                    t1.chiffre2.Text = chiffre2d
                End If
                t1.signe1.Text = ":"
            End If


            ' The second row pairs the right neighbour's "g" number (chiffre3g) with this tile's
            ' fixed chiffre1d. The operand order rules are the same as in the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    t1.chiffre3.Text = chiffre3g
                    t1.chiffre4.Text = chiffre1d
                    t1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first, as in the first row: chiffre3g 9 against chiffre1d 7 gives 9 -
                    ' 7.
                    If chiffre3g > chiffre1d Then
                        t1.chiffre3.Text = chiffre3g
                        t1.chiffre4.Text = chiffre1d
                    Else
                        t1.chiffre3.Text = chiffre1d
                        t1.chiffre4.Text = chiffre3g
                    End If
                    t1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        t1.chiffre3.Text = chiffre3g
                        t1.chiffre4.Text = chiffre1d
                    Else
                        t1.chiffre3.Text = chiffre1d
                        t1.chiffre4.Text = chiffre3g
                    End If
                    t1.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        t1.chiffre3.Text = chiffre3g
                        t1.chiffre4.Text = chiffre1d
                    Else
                        t1.chiffre3.Text = chiffre1d
                        t1.chiffre4.Text = chiffre3g
                    End If
                    t1.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's "h" number (chiffre4h) with chiffre1b and
            ' follows the same operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    t1.chiffre5.Text = chiffre4h
                    t1.chiffre6.Text = chiffre1b
                    t1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        t1.chiffre5.Text = chiffre4h
                        t1.chiffre6.Text = chiffre1b
                    Else
                        t1.chiffre5.Text = chiffre1b
                        t1.chiffre6.Text = chiffre4h
                    End If
                    t1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        t1.chiffre5.Text = chiffre4h
                        t1.chiffre6.Text = chiffre1b
                    Else
                        t1.chiffre5.Text = chiffre1b
                        t1.chiffre6.Text = chiffre4h
                    End If
                    t1.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        t1.chiffre5.Text = chiffre4h
                        t1.chiffre6.Text = chiffre1b
                    Else
                        t1.chiffre5.Text = chiffre1b
                        t1.chiffre6.Text = chiffre4h
                    End If
                    t1.signe3.Text = ":"
                End If
            End If

            ' Rows with no matching neighbour are filled with "/" and their answer fields are
            ' disabled. This lets the form show only the exercises that apply to this placement.
            If trd1 = 0 Then
                t1.chiffre3.Text = "/"
                t1.chiffre4.Text = "/"
                t1.resultat2.Text = "/"
                t1.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                t1.chiffre5.Text = "/"
                t1.chiffre6.Text = "/"
                t1.resultat3.Text = "/"
                t1.resultat3.Enabled = 0

            End If
            ' The total field is disabled only when both extra rows are missing; with at least one
            ' extra exercise it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                t1.total.Text = "/"
                t1.total.Enabled = 0
            End If

            ' When chiffremultiple is 1, each operand label in use gets nombrechiffre followed by
            ' " x". Labels m3..m6 are set only for rows that exist, matching the "/" rows above.
            If chiffremultiple = 1 Then
                t1.m1.Text = nombrechiffre & " x"
                t1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    t1.m3.Text = nombrechiffre & " x"
                    t1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    t1.m5.Text = nombrechiffre & " x"
                    t1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' triangel 2
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' Second attempt, run only when the first did not snap: the tile is
                            ' placed to the LEFT of an anchor. The "triangle" and "ctrl" loop
                            ' variables are reused from the first attempt.
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Tolerance window of 10 pixels around the spot 30 pixels left of
                                ' the anchor. An anchor at Left 100 accepts a drop at Left 60..80
                                ' with Top within 10 of the anchor's.
                                If (triangle40_1.Top - ctrl.Top <= 10 And triangle40_1.Top - ctrl.Top >= -10 And triangle40_1.Left - (ctrl.Left - 30) <= 10 And triangle40_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's "g" edge faces the tile here, so couleur 3 or 4
                                    ' is required and the number is read from chiffreg.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle40_1.Top = ctrl.Top
                                        ' Exact snap to Left - 30. It also sets gauche to 1 below;
                                        ' that field is not read in this method.
                                        triangle40_1.Left = ctrl.Left - 30
                                        triangle40_1.Enabled = 0

                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mirror of the first attempt: a placed tile exactly 30 pixels further left must show
            ' a "d" colour of 1 or 4.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality again: the neighbour must sit at
                                    ' triangle40_1.Left - 30 on the same Top.
                                    If triangle40_1.Left - 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The left neighbour's "d" number becomes chiffre3d
                                            ' and is paired with chiffre1g in the second row.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = 1

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next


            End If

            ' Same lower-row check as the first attempt: the tile 53 pixels below must show "h"
            ' colour 2 or 4, and it sets trh2.
            If trg2 = 1 Then
                'operations tri hauts

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle40_1.Top + 53 = ctrl3.Top And triangle40_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = 1

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'ablement 

            For h = 1 To 61
                ' Overlap scan over odd-suffix tiles, identical to the first attempt's. With trg2
                ' still 0 it checks the unsnapped drop position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = 0 Then

                                ' An exact position match with another placed odd tile sends
                                ' triangle40_1 home and exits before any form appears.
                                If (triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1") Then
                                    triangle40_1.Enabled = 1
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    triangle40_1.Enabled = 1

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' afficher llse  resultats du triangle 2


            If trg2 = 1 Then

                ' Second-attempt form: the first row pairs chiffre2g with chiffre1d, the mirror of
                ' the first attempt's chiffre2d with chiffre1g.
                Dim t1 = New calculseul


                t1.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Operation rules match the first attempt: larger first for 2 and 4, random order
                ' for 3.
                If operation = 1 Then
                    t1.chiffre1.Text = chiffre2g
                    t1.chiffre2.Text = chiffre1d
                    t1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        t1.chiffre1.Text = chiffre2g
                        t1.chiffre2.Text = chiffre1d
                    Else
                        t1.chiffre1.Text = chiffre1d
                        t1.chiffre2.Text = chiffre2g
                    End If
                    t1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        t1.chiffre1.Text = chiffre2g
                        t1.chiffre2.Text = chiffre1d
                    Else
                        t1.chiffre1.Text = chiffre1d
                        t1.chiffre2.Text = chiffre2g
                    End If
                    t1.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        t1.chiffre1.Text = chiffre2g
                        t1.chiffre2.Text = chiffre1d
                    Else
                        t1.chiffre1.Text = chiffre1d
                        t1.chiffre2.Text = chiffre2g
                    End If
                    t1.signe1.Text = ":"
                End If

                ' Second row for a left placement: the left neighbour's chiffre3d against
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        t1.chiffre3.Text = chiffre3d
                        t1.chiffre4.Text = chiffre1g
                        t1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            t1.chiffre3.Text = chiffre3d
                            t1.chiffre4.Text = chiffre1g
                        Else
                            t1.chiffre3.Text = chiffre1g
                            t1.chiffre4.Text = chiffre3d
                        End If
                        t1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            t1.chiffre3.Text = chiffre3d
                            t1.chiffre4.Text = chiffre1g
                        Else
                            t1.chiffre3.Text = chiffre1g
                            t1.chiffre4.Text = chiffre3d
                        End If
                        t1.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            t1.chiffre3.Text = chiffre3d
                            t1.chiffre4.Text = chiffre1g
                        Else
                            t1.chiffre3.Text = chiffre1g
                            t1.chiffre4.Text = chiffre3d
                        End If
                        t1.signe2.Text = ":"
                    End If
                End If

                ' Third row uses chiffre4h against chiffre1b, as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        t1.chiffre5.Text = chiffre4h
                        t1.chiffre6.Text = chiffre1b
                        t1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            t1.chiffre5.Text = chiffre4h
                            t1.chiffre6.Text = chiffre1b
                        Else
                            t1.chiffre5.Text = chiffre1b
                            t1.chiffre6.Text = chiffre4h
                        End If
                        t1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            t1.chiffre5.Text = chiffre4h
                            t1.chiffre6.Text = chiffre1b
                        Else
                            t1.chiffre5.Text = chiffre1b
                            t1.chiffre6.Text = chiffre4h
                        End If
                        t1.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            t1.chiffre5.Text = chiffre4h
                            t1.chiffre6.Text = chiffre1b
                        Else
                            t1.chiffre5.Text = chiffre1b
                            t1.chiffre6.Text = chiffre4h
                        End If
                        t1.signe3.Text = ":"
                    End If
                End If

                ' Missing rows become "/" and their answers are disabled, the same as in the first
                ' attempt's form.
                If trd2 = 0 Then
                    t1.chiffre3.Text = "/"
                    t1.chiffre4.Text = "/"
                    t1.resultat2.Text = "/"
                    t1.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    t1.chiffre5.Text = "/"
                    t1.chiffre6.Text = "/"
                    t1.resultat3.Text = "/"
                    t1.resultat3.Enabled = 0

                End If
                If trd2 = 0 And trh2 = 0 Then
                    t1.total.Text = "/"
                    t1.total.Enabled = 0
                End If
                ' Same multiplier labelling, gated on trd2 and trh2 for the optional rows.
                If chiffremultiple = 1 Then
                    t1.m1.Text = nombrechiffre & " x"
                    t1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        t1.m3.Text = nombrechiffre & " x"
                        t1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        t1.m5.Text = nombrechiffre & " x"
                        t1.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If

        ' Third attempt, only when neither side placement snapped: the tile is placed ABOVE an
        ' anchor, matching the anchor's "h" edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            ' As in the first two attempts, only placed even-suffix anchors above
                            ' the socle1 line qualify.
                            If ctrl.Enabled = 0 And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is Top - ctrl.Top + 53 within ±10, i.e. the tile within
                                ' 10 pixels of 53 above the anchor. Example: anchor at Top 300
                                ' accepts a drop at Top 237..257, with Left within 10 of the
                                ' anchor's.
                                If (triangle40_1.Top - ctrl.Top + 53 <= 10 And triangle40_1.Top - ctrl.Top + 53 >= -10 And triangle40_1.Left - ctrl.Left <= 10 And triangle40_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Exact snap: Top moves to the anchor's Top minus 53 and
                                        ' Left matches the anchor's, the reverse of the 53-pixel
                                        ' check used for the lower row.
                                        triangle40_1.Top = ctrl.Top - 53
                                        triangle40_1.Left = ctrl.Left
                                        triangle40_1.Enabled = 0

                                        ' trg3 drives the remaining checks, the form and the
                                        ' counter for this attempt.
                                        trg3 = 1
                                    Else
                                        triangle40_1.Top = triangle40_2.Top
                                        triangle40_1.Left = triangle40_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After snapping above, a placed tile exactly 30 pixels left must show a "d" colour of
            ' 1 or 4. A match stores chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact-equality side check, as in the other attempts; a
                                    ' colour mismatch sends the tile home and re-enables it.
                                    If triangle40_1.Left - 30 = ctrl2.Left And triangle40_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = 1

                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The next check looks to the RIGHT (Left + 30) for a "g" colour of 3 or 4. A match
            ' also sets trd3 and stores the number in chiffre3g.
            If trg3 = 1 Then
                'operations tri hauts

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Same exact alignment rule as the right-neighbour check in
                                    ' the first attempt.
                                    If triangle40_1.Left + 30 = ctrl3.Left And triangle40_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre3g is written here; the form's second row for
                                            ' this attempt is filled from chiffre3d and chiffre1g.
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle40_1.Top = triangle40_2.Top
                                            triangle40_1.Left = triangle40_2.Left
                                            triangle40_1.Enabled = 1

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'ablement 

            For h = 1 To 61
                ' Final overlap scan for the third attempt, over odd-suffix tiles and excluding
                ' triangle40_1 itself.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = 0 Then

                                ' An exact overlap undoes the placement and exits before the form
                                ' and the counter.
                                If (triangle40_1.Top = ctrl4.Top And triangle40_1.Left = ctrl4.Left And ctrl4.Name <> "triangle40_1") Then
                                    triangle40_1.Enabled = 1
                                    triangle40_1.Top = triangle40_2.Top
                                    triangle40_1.Left = triangle40_2.Left
                                    triangle40_1.Enabled = 1

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Third-attempt form: the first row pairs the anchor's "h" number chiffre2h with
            ' chiffre1b.
            If trg3 = 1 Then

                Dim t1 = New calculseul


                t1.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Same operation rules: sign by operation, larger first for 2 and 4, random order
                ' for 3.
                If operation = 1 Then
                    t1.chiffre1.Text = chiffre2h
                    t1.chiffre2.Text = chiffre1b
                    t1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        t1.chiffre1.Text = chiffre2h
                        t1.chiffre2.Text = chiffre1b
                    Else
                        t1.chiffre1.Text = chiffre1b
                        t1.chiffre2.Text = chiffre2h
                    End If
                    t1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        t1.chiffre1.Text = chiffre2h
                        t1.chiffre2.Text = chiffre1b
                    Else
                        t1.chiffre1.Text = chiffre1b
                        t1.chiffre2.Text = chiffre2h
                    End If
                    t1.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        t1.chiffre1.Text = chiffre2h
                        t1.chiffre2.Text = chiffre1b
                    Else
                        t1.chiffre1.Text = chiffre1b
                        t1.chiffre2.Text = chiffre2h
                    End If
                    t1.signe1.Text = ":"
                End If


                ' Second row uses chiffre3d against chiffre1g whenever trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        t1.chiffre3.Text = chiffre3d
                        t1.chiffre4.Text = chiffre1g
                        t1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            t1.chiffre3.Text = chiffre3d
                            t1.chiffre4.Text = chiffre1g
                        Else
                            t1.chiffre3.Text = chiffre1g
                            t1.chiffre4.Text = chiffre3d
                        End If
                        t1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            t1.chiffre3.Text = chiffre3d
                            t1.chiffre4.Text = chiffre1g
                        Else
                            t1.chiffre3.Text = chiffre1g
                            t1.chiffre4.Text = chiffre3d
                        End If
                        t1.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            t1.chiffre3.Text = chiffre3d
                            t1.chiffre4.Text = chiffre1g
                        Else
                            t1.chiffre3.Text = chiffre1g
                            t1.chiffre4.Text = chiffre3d
                        End If
                        t1.signe2.Text = ":"
                    End If
                End If
                ' Third row is filled from chiffre4h and chiffre1b only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        t1.chiffre5.Text = chiffre4h
                        t1.chiffre6.Text = chiffre1b
                        t1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            t1.chiffre5.Text = chiffre4h
                            t1.chiffre6.Text = chiffre1b
                        Else
                            t1.chiffre5.Text = chiffre1b
                            t1.chiffre6.Text = chiffre4h
                        End If
                        t1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            t1.chiffre5.Text = chiffre4h
                            t1.chiffre6.Text = chiffre1b
                        Else
                            t1.chiffre5.Text = chiffre1b
                            t1.chiffre6.Text = chiffre4h
                        End If
                        t1.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            t1.chiffre5.Text = chiffre4h
                            t1.chiffre6.Text = chiffre1b
                        Else
                            t1.chiffre5.Text = chiffre1b
                            t1.chiffre6.Text = chiffre4h
                        End If
                        t1.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get "/" and disabled answers; the total is disabled only when both
                ' are missing.
                If trd3 = 0 Then
                    t1.chiffre3.Text = "/"
                    t1.chiffre4.Text = "/"
                    t1.resultat2.Text = "/"
                    t1.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    t1.chiffre5.Text = "/"
                    t1.chiffre6.Text = "/"
                    t1.resultat3.Text = "/"
                    t1.resultat3.Enabled = 0

                End If
                If trd3 = 0 And trh3 = 0 Then
                    t1.total.Text = "/"
                    t1.total.Enabled = 0
                End If
                ' Multiplier labels for rows present, gated on trd3 and trh3.
                If chiffremultiple = 1 Then
                    t1.m1.Text = nombrechiffre & " x"
                    t1.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        t1.m3.Text = nombrechiffre & " x"
                        t1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        t1.m5.Text = nombrechiffre & " x"
                        t1.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If


        ' The counter goes up once per successful snap from any attempt. Every failure path exits
        ' earlier, so a reject never counts.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing snapped and no exit occurred (for example, a drop far from every anchor), so the
        ' tile returns to triangle40_2's position. Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_1.Top = triangle40_2.Top
            triangle40_1.Left = triangle40_2.Left
        End If

    End Sub

End Class
