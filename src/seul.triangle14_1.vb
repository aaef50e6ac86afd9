' Handles the mouse release on the triangle14_1 tile. A right release swaps the tile for
' triangle14_2. Any other release tries to lock the tile against a tile already placed, in a fixed
' order: first to the right of an anchor, then to the left of one, then above one; each later
' attempt runs only when the earlier ones attached nothing. After an attachment it looks for more
' placed tiles touching the tile's other sides, and it rejects the drop on a colour mismatch or an
' occupied spot. An accepted drop opens a calculseul form with one arithmetic row per matched pair
' of values. The work goes through form-level fields and the helpers couleur_triangle and
' chiffrage, which take input in couleur1 and chiffre and are read back through couleur and
' chiffred, chiffreg or chiffreh; a rejected or unmatched drop returns the tile to where
' triangle14_2 sits.
Imports System.Windows.Forms
Imports AxTransPicture
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every release over triangle14_1; only e.button and the positions of the panel's
    ''' controls drive what happens, and every rejection leaves through Exit Sub before the counter
    ''' and the final fallback at the end are reached.
    ''' </summary>
    Private Sub triangle14_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle14_1.MouseUpEvent


        ' Button value 2 is the right button: it hides this tile and brings triangle14_2 to the
        ' front. The placement checks below do not run after a right release.
        If e.button = 2 Then
            Me.triangle14_1.Visible = False

            Me.triangle14_2.Visible = True

            Me.triangle14_2.BringToFront()
            Exit Sub

        End If

        ' _mouseDown is cleared only for the left button, but any button other than the right one
        ' still runs all the placement checks below.
        If e.button = 1 Then _mouseDown = False

        ' These nine flags are shared fields reused on every release: trg marks the attachment to
        ' an anchor, trd a second side neighbour and trh a neighbour below, numbered per branch;
        ' clearing them keeps a previous drop from selecting rows in the new form.
        trg1 = 0

        trd1 = 0

        trh1 = 0

        trg2 = 0

        trd2 = 0

        trh2 = 0

        trg3 = 0

        trd3 = 0

        trh3 = 0

        ' The tile's own values. Each row of the form puts chiffre1g against a neighbour's d
        ' value, chiffre1d against a g value and chiffre1b against an h value.
        chiffre1g = 6

        chiffre1d = 6

        chiffre1b = 9

        '****************************************************************************************************************

        ' triangles restés sur leurs bases

        For a = 1 To 61

            ' Only names whose second index is 2, 4 or 6 are tried as anchors, for first indices 1
            ' to 61; names ending in 1, 3 or 5 are only looked at by the occupancy check further
            ' down.
            For b = 2 To 6 Step 2

                ' The generated name is matched against each control's Name, so a combination with
                ' no such control finds nothing and costs only the scan.
                triangle = "triangle" & a & "_" & b

                ' The whole of Panel1.Controls is walked for each of the 183 generated names, and
                ' this is repeated in every pass below.
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled tile is treated as locked in place. The Top limit skips any
                        ' tile whose top is not above socle1 by more than one tile height; for
                        ' example, with socle1.Top 500 and a height of 50, a tile at Top 460 is
                        ' ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle14_2 yields "coul14_2d"; a length of 12 only has to cover
                            ' the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle gets its input through couleur1 and the code reads
                            ' couleur right after it, so couleur1 must be set before each call.
                            Call couleur_triangle()

                            ' Snap test. The tile must be within 10 pixels of sitting exactly 30
                            ' pixels right of the anchor at the same height. Anchor at Left 200,
                            ' Top 100 and tile at Left 236, Top 95 give differences 6 and -5, both
                            ' inside ±10, so the tile snaps to Left 230, Top 100.
                            If triangle14_1.Top - ctrl.Top <= 10 And triangle14_1.Top - ctrl.Top >= -10 And triangle14_1.Left - (ctrl.Left + 30) <= 10 And triangle14_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side must be colour 1 or 4; any other value
                                ' rejects the whole drop immediately rather than trying other
                                ' anchors.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes its input from chiffre, and chiffred is read
                                    ' straight after into chiffre2d, the value the first row of
                                    ' the form uses.
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters because the neighbour
                                    ' and occupancy checks that follow compare coordinates with
                                    ' strict equality, not with a tolerance.
                                    triangle14_1.Top = ctrl.Top
                                    triangle14_1.Left = ctrl.Left + 30
                                    ' Disabling locks the tile and makes it match the Enabled =
                                    ' False test that these scans apply to placed tiles.
                                    triangle14_1.Enabled = False

                                    ' trg1 is set before the neighbour checks run; any later
                                    ' rejection leaves with Exit Sub, so a set trg1 never opens a
                                    ' form for a rejected drop.
                                    trg1 = 1

                                Else

                                    ' On a colour mismatch the tile goes back to where
                                    ' triangle14_2 sits and the handler ends, so no form opens and
                                    ' the counter is left unchanged.
                                    triangle14_1.Top = triangle14_2.Top
                                    triangle14_1.Left = triangle14_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' triangle déplacés en partant de base

        If trg1 = 1 Then

            ' With the tile locked, this pass looks for a placed tile exactly 30 pixels to its
            ' right at the same Top and reads that tile's g side.
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            ' Unlike the anchor search, no height limit against socle1 applies
                            ' here: any locked tile at the exact spot counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()
                                ' Exact equality works only because the tile was just snapped to
                                ' whole anchor coordinates; a neighbour even one pixel off is not
                                ' found.
                                If (triangle14_1.Left + 30) = ctrl2.Left And triangle14_1.Top = ctrl2.Top Then

                                    ' The right neighbour's g side must be colour 3 or 4; a
                                    ' mismatch undoes the whole placement, including the anchor
                                    ' attachment already made.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffreg is read right after chiffrage and kept in
                                        ' chiffre3g, which the second row pairs with the tile's
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' Re-enabling restores the state that snapping cleared, so
                                        ' the tile can be dragged again from triangle14_2's
                                        ' position.
                                        triangle14_1.Top = triangle14_2.Top
                                        triangle14_1.Left = triangle14_2.Left
                                        triangle14_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next

                Next
            Next
        End If

        ' Below-neighbour pass. It looks for a locked tile 53 pixels lower at the same Left, whose
        ' h side must be colour 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Example: a tile snapped to Top 100, Left 230 matches a placed
                                ' tile at Top 153, Left 230 and nothing else.
                                If (triangle14_1.Top + 53) = ctrl3.Top And triangle14_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        Call chiffrage()

                                        chiffre4h = chiffreh

                                        ' trh1 enables the third row; the neighbour value lands in
                                        ' chiffre4h, the same field every branch uses for the tile
                                        ' below.
                                        trh1 = 1

                                    Else

                                        triangle14_1.Top = triangle14_2.Top
                                        triangle14_1.Left = triangle14_2.Left

                                        triangle14_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next

                Next
            Next
        End If

        ' Occupancy check, run even when nothing snapped. Names whose second index is 1, 3 or 5
        ' are tested for sitting on exactly the same Top and Left as this tile.
        For h = 1 To 61

            For i = 1 To 5 Step 2


                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        ' The name test excludes triangle14_1 itself. It is one of the generated
                        ' names (14 and 1) and is disabled once snapped, so without the test it
                        ' would always collide with itself.
                        If ctrl4.Enabled = False Then
                            'triangle repoussé vers sa bas

                            If triangle14_1.Top = ctrl4.Top And triangle14_1.Left = ctrl4.Left And ctrl4.Name <> "triangle14_1" Then

                                ' A clash undoes the placement even when trg1 is already 1;
                                ' leaving here keeps the form from opening and the counter
                                ' unchanged.
                                triangle14_1.Enabled = True

                                triangle14_1.Top = triangle14_2.Top
                                triangle14_1.Left = triangle14_2.Left
                                triangle14_1.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If
                Next

            Next
        Next
        '*******************************************************************************************************************************
        If trg1 = 1 Then

            ' Each accepted drop gets its own new calculseul instance; its labels are filled in
            ' only after Show has been called.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' Timer2 starts and valide becomes "1" for every accepted drop, whatever the operation
            ' is.
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign. 1 gives "+" with the anchor value first, 2 gives "-" and 4
            ' gives ":" with the larger value first, and 3 gives "x" with a random order; any
            ' other value leaves the first row unfilled.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first: chiffre2d 3 against chiffre1g 6
                ' reads 6 - 3, and equal values take the Else branch with the same outcome.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. For example, Rnd 0.7 gives 2.4, so mul is 2 and the tile's own value goes
                ' first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction; only the sign differs.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"


            End If

            ' The second row is filled only when a right neighbour fitted: its g value chiffre3g
            ' against the tile's chiffre1d, ordered by operation as in the first row.
            If trd1 = 1 Then
                If operation = 1 Then

                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g 2 against chiffre1d 6 with operation 2 takes the Else
                    ' branch and reads 6 - 2.
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If

                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = ":"


                End If
            End If

            ' The third row pairs the neighbour below (chiffre4h) with the tile's chiffre1b, using
            ' the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then

                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If

                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If

                    calculseul1.signe3.Text = ":"

                End If
            End If

            ' Rows with no matching neighbour are shown as "/" and their result box is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' When only the first row is filled, the total box is marked "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's two values get a label of nombrechiffre
            ' followed by " x"; the first row always gets it, because that row is always filled
            ' here.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '**********************************************************************************************************
        'triangle déplacés vers sa gauche en se plaçant à sa base:

        If trg1 = 0 Then

            ' Second branch, reached only when the tile did not attach in the first branch: the
            ' tile now tries to sit 30 pixels left of a placed anchor and is matched against the
            ' anchor's g side.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' Same ±10 tolerance, mirrored. Anchor at Left 200, Top 100 and
                                ' tile at Left 165, Top 104 give 165 - 170 = -5 and 4, so the tile
                                ' snaps to Left 170, Top 100.
                                If triangle14_1.Top - ctrl.Top <= 10 And triangle14_1.Top - ctrl.Top >= -10 And triangle14_1.Left - (ctrl.Left - 30) <= 10 And triangle14_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g side must be colour 3 or 4, and chiffreg is
                                    ' copied into chiffre2g for the first row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg

                                        triangle14_1.Top = ctrl.Top
                                        triangle14_1.Left = ctrl.Left - 30
                                        triangle14_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only in this branch and never reset by
                                        ' this handler, so after a left-side attachment it stays 1
                                        ' until other code changes it.
                                        gauche = 1
                                    Else
                                        ' On a mismatch the tile goes back to triangle14_2's
                                        ' position and the handler ends here.
                                        triangle14_1.Top = triangle14_2.Top
                                        triangle14_1.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' triangle déplacés en partant de base

            If trg2 = 1 Then

                ' Second neighbour pass for this branch: a locked tile exactly 30 pixels further
                ' left at the same Top, read on its d side.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()
                                    If (triangle14_1.Left - 30) = ctrl2.Left And triangle14_1.Top = ctrl2.Top Then

                                        ' Colour 1 or 4 is accepted; the value goes to chiffre3d,
                                        ' which the second row pairs with the tile's chiffre1g.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle14_1.Top = triangle14_2.Top
                                            triangle14_1.Left = triangle14_2.Left
                                            triangle14_1.Enabled = True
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
                ' The below check is the same as in the first branch and writes the same chiffre4h
                ' field, flagged here by trh2.
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    ' The 53-pixel vertical offset is the same one the first
                                    ' branch uses, so both branches agree on where the tile below
                                    ' sits.
                                    If (triangle14_1.Top + 53) = ctrl3.Top And triangle14_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            Call chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle14_1.Top = triangle14_2.Top
                                            triangle14_1.Left = triangle14_2.Left

                                            triangle14_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' The same occupancy check runs again inside this branch whether or not trg2 was set.
            For h = 1 To 61

                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                'triangle repoussé vers sa bas

                                If triangle14_1.Top = ctrl4.Top And triangle14_1.Left = ctrl4.Left And ctrl4.Name <> "triangle14_1" Then

                                    triangle14_1.Enabled = True

                                    triangle14_1.Top = triangle14_2.Top
                                    triangle14_1.Left = triangle14_2.Left
                                    triangle14_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next

                Next
            Next

            If trg2 = 1 Then

                ' Form for the left-side attachment; the first row pairs the anchor's g value
                ' chiffre2g with the tile's chiffre1d.
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 8 against chiffre1d 6 with operation 2 reads 8 - 6; with
                    ' chiffre2g 4 the order flips to 6 - 4.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Multiplication order is drawn at random again, independently of any other
                    ' row's draw.
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If

                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = ":"


                End If

                ' The second row pairs the left neighbour's chiffre3d with the tile's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g

                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If

                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = ":"


                    End If
                End If

                ' The third row comes from the neighbour below, flagged by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If

                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If

                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If

                        calculseul2.signe3.Text = ":"

                    End If
                End If

                ' Unused rows and the total are blanked and disabled in the same way as in the
                ' first branch.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The multiplier labels follow the same per-row rule as in the first branch.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        '*************************************************************************************************
        'triangle en haut
        If trg1 = 0 And trg2 = 0 Then

            ' Third branch, reached only when neither side attached: the tile must sit 53 pixels
            ' above a placed anchor at the same Left and is matched against the anchor's h side.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                Call couleur_triangle()

                                ' The test rearranges to the tile's Top being within 10 of
                                ' ctrl.Top - 53. Anchor at Top 200, Left 120 and tile at Top 150,
                                ' Left 118 give 150 - 200 + 53 = 3 and -2, so the tile snaps to
                                ' Top 147, Left 120.
                                If triangle14_1.Top - ctrl.Top + 53 <= 10 And triangle14_1.Top - ctrl.Top + 53 >= -10 And triangle14_1.Left - ctrl.Left <= 10 And triangle14_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side must be colour 2 or 4; any other value
                                    ' sends the tile back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' The anchor value is kept in chiffre2h, which the first
                                        ' row pairs with the tile's chiffre1b.
                                        chiffre2h = chiffreh

                                        triangle14_1.Top = ctrl.Top - 53
                                        triangle14_1.Left = ctrl.Left
                                        triangle14_1.Enabled = False

                                        trg3 = 1


                                    Else
                                        triangle14_1.Top = triangle14_2.Top
                                        triangle14_1.Left = triangle14_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' triangle déplacés en partant de base

            If trg3 = 1 Then

                ' Neighbour to the left: exactly 30 pixels left at the same Top, read on its d
                ' side with colour 1 or 4, flagged by trd3.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()
                                    If (triangle14_1.Left - 30) = ctrl2.Left And triangle14_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle14_1.Top = triangle14_2.Top
                                            triangle14_1.Left = triangle14_2.Left
                                            triangle14_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' Neighbour to the right: exactly 30 pixels right at the same Top, read on its g side
            ' with colour 3 or 4.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle14_1.Left + 30) = ctrl3.Left And triangle14_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else

                                            triangle14_1.Top = triangle14_2.Top
                                            triangle14_1.Left = triangle14_2.Left

                                            triangle14_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' The occupancy check runs once more before this branch's form can open.
            For h = 1 To 61

                For i = 1 To 5 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                'triangle repoussé vers sa bas

                                If triangle14_1.Top = ctrl4.Top And triangle14_1.Left = ctrl4.Left And ctrl4.Name <> "triangle14_1" Then

                                    triangle14_1.Enabled = True

                                    triangle14_1.Top = triangle14_2.Top
                                    triangle14_1.Left = triangle14_2.Left
                                    triangle14_1.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If
                    Next

                Next
            Next

            ' Form for the attachment above a placed tile; the first row pairs chiffre2h with the
            ' tile's chiffre1b.
            If trg3 = 1 Then

                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If

                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If

                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If

                    calculseul3.signe1.Text = ":"


                End If

                ' The second row pairs chiffre3d with the tile's chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If

                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = ":"


                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If

                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If

                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If

                        calculseul3.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are blanked and their result boxes disabled, as in the
                ' other branches.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                ' The total is disabled only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                ' Multiplier labels are set per filled row when chiffremultiple is 1.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' The shared counter grows by one for each release that attached to an anchor and passed
        ' every check, since every rejection has already left the handler; compteur shows the new
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor was within tolerance in any branch, the tile is sent back to
        ' triangle14_2's position without any form opening.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle14_1.Top = triangle14_2.Top
            triangle14_1.Left = triangle14_2.Left
        End If


    End Sub

End Class
