' Handles the mouse release on the tile triangle54_3 in Panel1: it tries to lock the tile against
' a tile already placed there, checks the tiles that would then touch its other sides, and opens a
' calculseul form with one arithmetic line per touching edge. Three placement attempts run in a
' fixed order: to the right of a placed tile, then to its left, then above it; each later attempt
' runs only if the earlier ones found nothing. Placed tiles are recognised by Enabled = False. The
' handler passes names and values to couleur_triangle and chiffrage through shared fields
' (couleur1 and couleur, chiffre and chiffred, chiffreg, chiffreh). A failed check sends the tile
' back to triangle54_2's position and leaves, while a successful placement raises
' compteurtriangle.
Imports System.ComponentModel.Design
Imports System.Drawing.Printing
Imports System.Resources


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs for every mouse button. The right-button branch below returns early, and any other
    ''' button goes through the full placement logic; only button 1 also clears _mouseDown.
    ''' </summary>
    Private Sub triangle54_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_3.MouseUpEvent

        ' A right click hides this tile and brings triangle54_4 to the front in its place. The
        ' placement checks below do not run.
        If e.button = 2 Then
            triangle54_3.Visible = False
            triangle54_4.Visible = True
            triangle54_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A middle-button release still runs every
        ' placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0

        ' The third-attempt flags are cleared too, because the final counter and reset steps test
        ' all three trg flags together.
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own edge numbers, fixed for triangle54_3. Each one is paired with
        ' the number read from whichever placed tile touches the matching edge: chiffre1g with a
        ' tile on its left, chiffre1d with a tile on its right, and chiffre1b with a tile below.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1b = 3

        ' First attempt: search every even-numbered placed tile (names triangle1_2 to
        ' triangle61_6) for one this tile can sit to the right of. A name with no matching control
        ' in Panel1 is simply never hit by the inner loop.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The name is rebuilt for each a/b pair and compared against every control in
                ' Panel1. A match therefore costs a full scan of the panel, repeated 183 times per
                ' attempt.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles count as anchors (Enabled = False). An anchor must
                        ' also sit higher than socle1's top minus one tile height, so tiles
                        ' resting at that level cannot anchor a placement.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight characters of "triangle". For
                            ' example, "triangle12_4" becomes "coul12_4d", which names the colour
                            ' of that tile's "d" edge for couleur_triangle.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read only after this call, so the order matters: couleur1
                            ' must be set first, and couleur holds the colour of the edge just
                            ' named.
                            couleur_triangle()
                            ' Snap window: the tile must be within 10 pixels vertically of the
                            ' anchor and within 10 pixels of the anchor's Left + 30. For example,
                            ' with the anchor at Left 200, Top 100, a tile dropped at Left 235,
                            ' Top 95 gives 235 - 230 = 5 and 95 - 100 = -5, so it qualifies and is
                            ' later snapped to 230, 100.
                            If triangle54_3.Top - ctrl.Top <= 10 And triangle54_3.Top - ctrl.Top >= -10 And triangle54_3.Left - (ctrl.Left + 30) <= 10 And triangle54_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's "d" edge colour must be 1 or 4 for this side. Any
                                ' other colour inside the snap window rejects the drop entirely
                                ' instead of trying other anchors.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters: the neighbour checks
                                    ' below compare positions with strict equality, not with the
                                    ' 10-pixel window.
                                    triangle54_3.Top = ctrl.Top
                                    triangle54_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' mark every scan in this handler uses to recognise placed
                                    ' tiles. It also lets other tiles use it as an anchor later.
                                    triangle54_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the tile is put back at triangle54_2's
                                    ' position and the handler leaves before any counter or form
                                    ' update.
                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile locked, look for a placed tile touching its right side, which lies exactly
        ' 30 pixels to the right on the same row.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' This search has no socle1 height limit, unlike the anchor search, so any
                    ' placed even-numbered tile can be the right-hand neighbour.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's "g" edge is the one that faces this tile's right
                                ' side, so its colour is looked up with the "g" suffix.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here because both tiles are already
                                ' snapped to the grid. A tile that is off by even one pixel is
                                ' ignored rather than rejected.
                                If triangle54_3.Left + 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then
                                    ' Every colour from 1 to 4 is accepted on this edge. Only a
                                    ' colour outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here must also re-enable the tile, because it
                                        ' was disabled when it snapped. Otherwise it would stay
                                        ' marked as placed at its home position.
                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        triangle54_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Then look for a placed tile exactly 53 pixels below with the same Left. That tile's "h"
        ' edge meets this tile's bottom edge, paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle54_3.Top + 53 = ctrl3.Top And triangle54_3.Left = ctrl3.Left Then
                                    ' The lower neighbour's "h" edge must be colour 3 or 4; any
                                    ' other colour undoes the placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        triangle54_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        'deuxieme etape on clique sur case fixe au dessus donc on verifie si case fixe dessus ?

        For h = 1 To 61
            ' Only the odd-numbered tiles (_1, _3, _5) are searched here, which is the group
            ' triangle54_3 itself belongs to, so the name test below excludes it.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' An odd tile already placed at exactly this spot means the cell is
                            ' taken. The tile is sent home and re-enabled even though its
                            ' neighbours were already read, and the counter is not raised.
                            If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then
                                triangle54_3.Enabled = True
                                triangle54_3.Top = triangle54_2.Top
                                triangle54_3.Left = triangle54_2.Left
                                triangle54_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only if the tile snapped and survived the overlap check. One calculseul form is
        ' shown per successful release, and it is filled after Show.
        If trg1 = 1 Then

            ' A new calculseul instance is made each time, so repeated placements open separate
            ' forms.
            Dim calculseul1 As New calculseul

            calculseul1.Show()
            ' The operation field picks the sign for all three lines: 1 for "+", 2 for "-", 3 for
            ' "x", 4 for ":". For any other value no operand or sign is written for this line.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first so the expected result is not
                ' negative. For example, with chiffre2d = 4 and chiffre1g = 9 the line reads 9 -
                ' 4.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before the order is drawn.
                Randomize()

                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2. This picks which of the two operands is shown first for the multiplication.
                mul = Int((2 * Rnd) + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If


            ' The second line is filled only if a right-hand neighbour was found. It pairs that
            ' neighbour's number (chiffre3g) with this tile's chiffre1d, using the same ordering
            ' rules as the first line.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Division, like subtraction, puts the larger operand first.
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

                    ' The operand order is drawn again for this line, so each line can come out in
                    ' a different order.
                    mul = Int((2 * Rnd) + 1)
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

            ' The third line pairs the lower neighbour's number (chiffre4h) with this tile's
            ' bottom number chiffre1b, and is filled only when trh1 was set.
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
                    mul = Int((2 * Rnd) + 1)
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


            ' With no right-hand neighbour, the second line shows "/" and its answer box is
            ' disabled, so only the lines that exist can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            ' The same blanking applies to the third line when no lower neighbour was found.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra lines are missing. With at least one of
            ' them present it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If


            ' In multiple mode every operand shown gets a prefix of nombrechiffre followed by "
            ' x". The first line's labels always get it; the second and third lines' labels get it
            ' only when those lines are used.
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

        ' Second attempt, tried only when the first found no anchor: the tile is placed to the
        ' left of a placed tile, mirroring the first attempt with the g and d roles swapped.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, but centred on the anchor's Left - 30. For
                                ' example, an anchor at Left 200 accepts a tile dropped between
                                ' 160 and 180.
                                If triangle54_3.Top - ctrl.Top <= 10 And triangle54_3.Top - ctrl.Top >= -10 And triangle54_3.Left - (ctrl.Left - 30) <= 10 And triangle54_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor's "g" edge faces the tile and accepts any
                                    ' colour from 1 to 4. Its number goes to chiffre2g and is
                                    ' later paired with this tile's chiffre1d.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_3.Top = ctrl.Top
                                        triangle54_3.Left = ctrl.Left - 30
                                        triangle54_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, recording that the
                                        ' tile was placed on the anchor's left.
                                        gauche = 1
                                    Else
                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The tile's other side now faces left, so the extra neighbour is looked for 30 pixels
            ' to the left on the same row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour on the left is read through its "d" edge, and
                                    ' its number is paired with chiffre1g on the second line.
                                    If triangle54_3.Left - 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then
                                        ' As on the first attempt, a "d" edge is accepted only
                                        ' with colour 1 or 4.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check is the same as on the first attempt. It writes to the same
            ' chiffre4h field and uses trh2 instead of trh1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle54_3.Top + 53 = ctrl3.Top And triangle54_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'deuxieme etape on clique sur case fixe au dessus donc on verifie si case fixe dessus ?

            For h = 1 To 61
                ' Same overlap test as before, run after the second attempt's neighbour reads.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' An occupied cell sends the tile home and leaves before
                                ' calculseul2 is created or the counter moves.
                                If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then
                                    triangle54_3.Enabled = True
                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left
                                    triangle54_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is built as for the first attempt, but its first line pairs chiffre2g with
            ' chiffre1d because the anchor lies on the tile's right.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul

                calculseul2.Show()
                ' The operation codes and the ordering rules are the same as in the first
                ' attempt's form.
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger value first for subtraction. For example, chiffre2g = 7 and chiffre1d
                    ' = 2 give 7 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd) + 1)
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


                ' The second line uses the left-hand neighbour's chiffre3d against this tile's
                ' left number chiffre1g.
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

                        mul = Int((2 * Rnd) + 1)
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

                ' The third line again pairs chiffre4h with chiffre1b and is gated by trh2.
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
                        mul = Int((2 * Rnd) + 1)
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


                ' Missing lines are blanked with "/" exactly as in the first form.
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

                ' The multiple-mode prefixes follow the same rule: the first line always gets
                ' them, and the others only when their neighbour was found.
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


        ' Third attempt, tried only when neither side placement matched: the tile is placed
        ' directly above a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test centres on the anchor's Top - 53. For example, an
                                ' anchor at Top 300 with a tile at Top 250 gives 250 - 300 + 53 =
                                ' 3, which is inside the window. The horizontal check uses the
                                ' anchor's own Left with no offset.
                                If triangle54_3.Top - ctrl.Top + 53 <= 10 And triangle54_3.Top - ctrl.Top + 53 >= -10 And triangle54_3.Left - ctrl.Left <= 10 And triangle54_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is snapped 53 pixels above the anchor, the same
                                        ' vertical spacing the lower-neighbour checks use.
                                        triangle54_3.Top = ctrl.Top - 53
                                        triangle54_3.Left = ctrl.Left
                                        triangle54_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_3.Top = triangle54_2.Top
                                        triangle54_3.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping above, the tile's left side is checked against a placed tile 30
            ' pixels to the left, read through its "d" edge and accepted only with colour 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The positions are compared exactly, since both tiles now sit
                                    ' on the grid.
                                    If triangle54_3.Left - 30 = ctrl2.Left And triangle54_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The tile's right side is then checked against a placed tile 30 pixels to the right
            ' on the same row, whose edge colour must be from 1 to 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A tile found here also sets trd3, the same flag the
                                    ' left-side check uses. Either side found therefore enables
                                    ' the second line of calculseul3.
                                    If triangle54_3.Left + 30 = ctrl3.Left And triangle54_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle54_3.Top = triangle54_2.Top
                                            triangle54_3.Left = triangle54_2.Left
                                            triangle54_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'deuxieme etape on clique sur case fixe au dessus donc on verifie si case fixe dessus ?

            For h = 1 To 61
                ' The overlap test runs a third time with the same rule: an odd tile already at
                ' this exact spot sends the tile home.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' As in the other attempts, this exit happens before the form is
                                ' shown or the counter is raised.
                                If triangle54_3.Top = ctrl4.Top And triangle54_3.Left = ctrl4.Left And ctrl4.Name <> "triangle54_3" Then
                                    triangle54_3.Enabled = True
                                    triangle54_3.Top = triangle54_2.Top
                                    triangle54_3.Left = triangle54_2.Left
                                    triangle54_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first line of calculseul3 pairs the anchor's "h" number (chiffre2h) with this
            ' tile's bottom number chiffre1b.
            If trg3 = 1 Then

                Dim calculseul3 As New calculseul

                calculseul3.Show()
                ' The operation codes work as before: 1 for "+", 2 for "-", 3 for "x" in random
                ' order, and 4 for ":" with the larger value first.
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

                    mul = Int((2 * Rnd) + 1)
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

                ' The second line shows chiffre3d against chiffre1g when trd3 is set, using the
                ' same ordering rules.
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

                        mul = Int((2 * Rnd) + 1)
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

                ' The third line is gated by trh3, which the reset at the top cleared for this
                ' release.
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
                        mul = Int((2 * Rnd) + 1)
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


                ' Lines without a neighbour are blanked with "/" and their answer boxes disabled,
                ' and the total is disabled when both are blank.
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
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                ' Multiple-mode prefixes follow the same gating by trd3 and trh3.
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
        'si dedans on ajoute + 1
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Exactly one attempt can set its trg flag in a release, so the counter rises by one
            ' per successful placement. compteur shows the running value.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        'remet position de depart
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no attempt found an anchor within the snap windows, the tile goes back to
            ' triangle54_2's position. It stays enabled because it was never disabled.
            triangle54_3.Top = triangle54_2.Top
            triangle54_3.Left = triangle54_2.Left

        End If


    End Sub

End Class
