' Handles the release of tile triangle17_3 on the puzzle board in Panel1. A right click swaps it
' for triangle17_4, while a left-button release tries to snap it against a tile already placed on
' the board. The snap is tried in three phases in turn: to the right of an anchor tile, to its
' left, then directly above it. Each phase checks the colour code of every touching edge it finds
' among the placed tiles, and a mismatch sends the tile back to triangle17_2's position. When a
' snap passes the edge and overlap checks, a new calculseul form opens with one arithmetic row per
' matched edge, filled with edge numbers read through chiffrage, and the shared counter
' compteurtriangle goes up by one. The steps share form fields rather than passing values: the tr
' flags record which edges matched, and couleur, chiffred, chiffreg and chiffreh are read right
' after the couleur_triangle and chiffrage calls.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-button branch, a release ends in one of three ways. An Exit Sub can
    ''' send the tile back to triangle17_2's position. A snap can open a single calculseul form and
    ''' increment the counter. If no snap happens, the tile is sent back at the end. At most one
    ''' form opens, because the second and third phases run only when the earlier phases found no
    ''' anchor.
    ''' </summary>
    Private Sub triangle17_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_3.MouseUpEvent

        ' Button 2 is the right button. It hides this tile and shows triangle17_4 in its place,
        ' brought to the front, and the checks below do not run for triangle17_3.
        If e.button = 2 Then
            triangle17_3.Visible = False
            triangle17_4.Visible = True
            triangle17_4.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears _mouseDown. Any button other than 2, such as the middle one,
        ' still runs the snap logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are shared fields, so they must be reset on every release. Otherwise a
        ' match left over from an earlier drop would make the phases below treat an edge as
        ' already paired. Flags ending in 1 belong to the first phase, 2 to the second and 3 to
        ' the third.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on triangle17_3's own edges. chiffre1g is always paired with
        ' a tile on its left, chiffre1d with a tile on its right, and chiffre1b with the tile 53
        ' pixels below.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1b = 5
        ' a runs from 1 to 61 and b takes 2, 4 and 6, so 183 names are tried, from triangle1_2 to
        ' triangle61_6. Odd-indexed tiles, triangle17_3 included, are never used as anchors in
        ' this scan.
        a = 1
        Do Until a > 61
            b = 2
            Do Until b > 6
                triangle = "triangle" & a & "_" & b
                ' Each candidate name triggers a full pass over Panel1.Controls. A name with no
                ' matching control simply produces no match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a placed tile here, the same state a successful snap
                        ' below gives triangle17_3. The Top filter keeps only tiles higher than
                        ' socle1's top by more than triangle1_1's height.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-character prefix, so triangle5_2
                            ' gives "5_2" and couleur1 becomes coul5_2d. The code reads couleur
                            ' right after calling couleur_triangle and treats it as that edge's
                            ' code.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the anchor's Top
                            ' and of a point 30 pixels right of its Left. Example: an anchor at
                            ' Left 100, Top 200 and a release at Left 124, Top 207 give -6 and 7,
                            ' both inside the band, so the tile snaps.
                            If triangle17_3.Top - ctrl.Top <= 10 And triangle17_3.Top - ctrl.Top >= -10 And triangle17_3.Left - (ctrl.Left + 30) <= 10 And triangle17_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Code 4 is accepted on every kind of edge in this handler. For a
                                ' d edge the only other accepted code is 1. Any other code rejects
                                ' the drop at once, even if an anchor later in the scan would have
                                ' matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap writes the exact position. This matters because the
                                    ' neighbour checks below compare coordinates with = and have
                                    ' no tolerance.
                                    triangle17_3.Top = ctrl.Top
                                    triangle17_3.Left = ctrl.Left + 30
                                    ' Disabling marks triangle17_3 as placed. The scan keeps
                                    ' going, so a later anchor within range is compared against
                                    ' this new position.
                                    triangle17_3.Enabled = False


                                    trg1 = 1
                                Else
                                    ' A rejection puts the tile back at triangle17_2's coordinates
                                    ' and leaves before the form or the counter is reached.
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next ctrl
                ' Stepping by 2 keeps b at 2, 4 and 6, and the loop ends when b reaches 8.
                b = b + 2
            Loop
            a = a + 1
        Loop
        ' This is the right-hand neighbour check, which runs only after a first-phase snap. It
        ' looks for a placed even-indexed tile exactly 30 pixels to the right at the same Top and
        ' reads that tile's g edge. The socle1 filter does not apply here.
        If trg1 = 1 Then
            c = 1
            Do Until c > 61
                d = 2
                Do Until d > 6
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The test is exact equality, so a neighbour must sit precisely
                                ' one 30-pixel step away. A tile one pixel off is ignored rather
                                ' than rejected.
                                If triangle17_3.Left + 30 = ctrl2.Left And triangle17_3.Top = ctrl2.Top Then
                                    ' A g edge is accepted with code 2 or 4. On a mismatch the
                                    ' tile goes back and is enabled again, which undoes the
                                    ' disable from the snap.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g holds the neighbour's number for the second
                                        ' calculation row. Its value is used only when trd1 is 1.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        triangle17_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next ctrl2
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If
        ' This is the lower neighbour check: a placed even-indexed tile exactly 53 pixels lower at
        ' the same Left. Its h edge is read and accepted with code 3 or 4.
        If trg1 = 1 Then
            f = 1
            Do Until f > 61
                g = 2
                Do Until g > 6
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle17_3.Top + 53 = ctrl3.Top And triangle17_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h feeds the third row, where it is paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        ' This rejection re-enables the tile, as in the right-hand
                                        ' check.
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        triangle17_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next ctrl3
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If
        ' This is the overlap check over odd-indexed names, since i takes 1, 3 and 5. If a placed
        ' tile other than triangle17_3 already sits at exactly the same Top and Left, the drop is
        ' undone. It also runs when no snap happened, comparing the release position.
        h = 1
        Do Until h > 61
            i = 1
            Do Until i > 5
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle17_3 has an odd index and is
                            ' disabled after a snap. Without it, the tile would match itself at
                            ' its own position.
                            If triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3" Then
                                triangle17_3.Enabled = True
                                triangle17_3.Top = triangle17_2.Top
                                triangle17_3.Left = triangle17_2.Left
                                triangle17_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If


                Next ctrl4
                i = i + 2
            Loop
            h = h + 1
        Loop

        ' This builds the exercise for a first-phase snap. A new calculseul form is created and
        ' shown for each successful drop, and it is held only in a local variable.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the arithmetic: 1 is addition, 2 subtraction, 3 multiplication and
            ' 4 division, each with its sign written to signe1. Any other value leaves the first
            ' row's numbers and sign untouched by this code.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction shows whichever number compares greater first. For example, 3 and 2
                ' give 3 - 2, while 1 and 2 give 2 - 1. Equal numbers take the Else branch, which
                ' shows the same digits either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The multiplication order is chosen at random. Randomize reseeds the generator,
                ' and Int(2 * Rnd() + 1) maps Rnd's range [0, 1) onto 1 or 2. For example, Rnd
                ' 0.73 gives Int(2.46) = 2, so chiffre1g is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with chiffre1d under the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the lower neighbour matched, pairing chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are filled with "/" and their answer box, resultat2 or
            ' resultat3, is disabled. Only real pairings stay answerable.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With neither neighbour, only the first row is left, so total is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Rows shown as "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The second phase is tried only if the first phase found no anchor. Here triangle17_3
        ' snaps 30 pixels left of an anchor, pairing the anchor's g edge with chiffre1d.
        If trg1 = 0 Then
            a = 1
            Do Until a > 61
                b = 2
                Do Until b > 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This uses the same 10-pixel tolerance as the first phase, but
                                ' around ctrl.Left - 30. For example, an anchor at Left 100
                                ' accepts a release with Left between 60 and 80.
                                If triangle17_3.Top - ctrl.Top <= 10 And triangle17_3.Top - ctrl.Top >= -10 And triangle17_3.Left - (ctrl.Left - 30) <= 10 And triangle17_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g edge is accepted with code 2 or 4. Any other code sends
                                    ' the tile back and leaves at once.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg

                                        triangle17_3.Top = ctrl.Top
                                        ' The snap writes the exact offset, so the equality checks
                                        ' that follow can find neighbours.
                                        triangle17_3.Left = ctrl.Left - 30
                                        triangle17_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path, when a second-phase
                                        ' snap succeeds.
                                        gauche = 1
                                    Else
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' This is the left-hand neighbour check: a placed tile exactly 30 pixels to the left
            ' at the same Top. Its d edge is read with code 1 or 4, and the number is stored in
            ' chiffre3d for the second row against chiffre1g.
            If trg2 = 1 Then
                c = 1
                Do Until c > 61
                    d = 2
                    Do Until d > 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' As in the first phase, an exact match is required. A
                                    ' mismatch re-enables the tile before sending it back.
                                    If triangle17_3.Left - 30 = ctrl2.Left And triangle17_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' This is the lower neighbour check, the same test as in the first phase, and it
            ' reuses chiffre4h.
            If trg2 = 1 Then
                f = 1
                Do Until f > 61
                    g = 2
                    Do Until g > 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle17_3.Top + 53 = ctrl3.Top And triangle17_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' This overlap check is the same as above, applied to the second-phase position.
            h = 1
            Do Until h > 61
                i = 1
                Do Until i > 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3" Then
                                    triangle17_3.Enabled = True
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    triangle17_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                    i = i + 2
                Loop
                h = h + 1
            Loop

            ' This is the second-phase form. Row one pairs chiffre2g with chiffre1d, row two
            ' chiffre3d with chiffre1g, and row three chiffre4h with chiffre1b. The operation
            ' rules and "/" handling match the first-phase form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction shows the greater-comparing number first: chiffre2g 5 and
                    ' chiffre1d 4 give 5 - 4.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same random order as before: 1 puts the anchor's number first,
                    ' and 2 puts chiffre1d first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' The second row uses the left-hand neighbour's chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the lower neighbour's chiffre4h against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows become "/" with their answer boxes disabled, and total is disabled
                ' when both are missing.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule as in the first form, limited to
                ' filled rows.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' The third phase is tried only when neither horizontal snap happened. Here triangle17_3
        ' goes directly above an anchor, 53 pixels higher, pairing the anchor's h edge with
        ' chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do Until a > 61
                b = 2
                Do Until b > 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The tolerance is centred 53 pixels above the anchor. For
                                ' example, an anchor at Top 300 accepts a release with Top between
                                ' 237 and 257 and with Left within 10 of the anchor's Left.
                                If triangle17_3.Top - ctrl.Top + 53 <= 10 And triangle17_3.Top - ctrl.Top + 53 >= -10 And triangle17_3.Left - ctrl.Left <= 10 And triangle17_3.Left - ctrl.Left >= -10 Then
                                    ' An h edge is accepted with code 3 or 4. Any other code sends
                                    ' the tile back and leaves.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh

                                        ' The exact offset is written back so the neighbour checks
                                        ' can compare with equality.
                                        triangle17_3.Top = ctrl.Top - 53
                                        triangle17_3.Left = ctrl.Left
                                        triangle17_3.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next ctrl

                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' This is the left-hand neighbour check on the d edge, with code 1 or 4. A match sets
            ' trd3 and chiffre3d.
            If trg3 = 1 Then
                c = 1
                Do Until c > 61
                    d = 2
                    Do Until d > 6
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' The neighbour must sit exactly 30 pixels to the left at the
                                    ' same Top. A mismatch re-enables the tile and sends it back.
                                    If triangle17_3.Left - 30 = ctrl2.Left And triangle17_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' This is the right-hand neighbour check on the g edge, with code 2 or 4. This search
            ' also sets trd3 and stores its number in chiffre3g.
            If trg3 = 1 Then
                f = 1
                Do Until f > 61
                    g = 2
                    Do Until g > 6
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle17_3.Left + 30 = ctrl3.Left And triangle17_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If


            ' This is the overlap check for the third-phase position, the same as in the other
            ' phases.
            h = 1
            Do Until h > 61
                i = 1
                Do Until i > 5
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3" Then
                                    triangle17_3.Enabled = True
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    triangle17_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' This is the third-phase form. Row one pairs chiffre2h with chiffre1b, and row two
            ' pairs chiffre3d with chiffre1g, under the same operation rules.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction shows the greater-comparing number first: chiffre2h 2 and
                    ' chiffre1b 5 give 5 - 2.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows become "/" with their answer boxes disabled, as in the other two
                ' forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as before, limited to the rows that
                ' were filled.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The counter rises once per successful drop, whichever phase made the snap, and compteur
        ' shows the new total. A drop rejected by any Exit Sub above never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' If no phase found an anchor within range, the tile goes back to triangle17_2's
        ' coordinates. Enabled is left alone, since no snap disabled the tile during this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_3.Top = triangle17_2.Top
            triangle17_3.Left = triangle17_2.Left
        End If
    End Sub

End Class
