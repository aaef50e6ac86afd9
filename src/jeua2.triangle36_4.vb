' Handles the release of one draggable tile, triangle36_4, on panel1. A right-click swaps it for
' triangle36_5; any other release tries to snap it beside or below a tile that is already placed.
' Three placement tries run in order (to the right of a placed tile, to its left, then below it),
' and each later try runs only when the earlier ones snapped nothing. After a snap, the tile's
' other sides are tested against neighbours at exact offsets, and an overlap with a placed
' even-suffix tile undoes the drop. A successful snap opens a calculseul form with one row per
' matched side, and all matching passes through shared fields: couleur1 is set before
' couleur_triangle and couleur is read after it, and chiffre is set before chiffrage and chiffred,
' chiffreg or chiffreb is read after it.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle36_4. Each try keeps three flags (trg, trd, trh)
    ''' that record which sides matched; the trg flag decides whether that try tests the remaining
    ''' sides and opens a form. A match with the wrong colour sends the tile back to the position of
    ''' triangle36_1 and ends the handler at once. A successful snap leaves the tile disabled, and
    ''' the scans here treat any disabled tile as a placed one.
    ''' </summary>
    Private Sub triangle36_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_4.MouseUpEvent
        ' A right-click swaps this tile for triangle36_5. The rest of the handler does not run
        ' afterwards.
        If e.button = 2 Then
            triangle36_4.Visible = False
            triangle36_5.Visible = True
            Me.triangle36_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, but the placement checks below run for every
        ' button except the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at zero on each release, so a result from an earlier drop cannot
        ' leak into this drop's tests, its form or the counter update at the end.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values belonging to this tile. In each form row one of them is paired with the
        ' value read from a neighbour's touching side; for example, the first try pairs chiffre1g
        ' with chiffre2d.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 6

        ' First try: the tile was dropped just to the right of a placed tile. The names
        ' triangleN_1, triangleN_3 and triangleN_5, for N from 1 to 61, are built in turn, so only
        ' these odd-suffix tiles can be candidates here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The whole of panel1.Controls is walked for each of the 183 names, so a name that
                ' has no control simply matches nothing.
                For Each ctrl In panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled, and only while this tile sits
                        ' higher than socle1.Top minus the height of triangle1_1. Any drop lower
                        ' than that matches no candidate in this scan.
                        If ctrl.Enabled = False And triangle36_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_3" gives "coul12_3d"; a length of 12 is
                            ' more than any suffix needs. couleur1 must be set before
                            ' couleur_triangle is called, because couleur is tested right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The call happens for every placed candidate, near or not, so when
                            ' the distance test passes, couleur belongs to the candidate being
                            ' examined.
                            couleur_triangle()
                            ' This is a 10-pixel tolerance around the spot 30 pixels right of the
                            ' candidate. Example: a candidate at Top 200, Left 100 and a drop at
                            ' Top 207, Left 124 give differences of 7 and 124 - 130 = -6. Both are
                            ' in range, so the tile snaps to Top 200, Left 130.
                            If triangle36_4.Top - ctrl.Top <= 10 And triangle36_4.Top - ctrl.Top >= -10 And triangle36_4.Left - (ctrl.Left + 30) <= 10 And triangle36_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts only couleur 3 or 4. Any other value sends the
                                ' tile back and leaves the handler, so neither of the later tries
                                ' runs.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from chiffre, and chiffred is read straight
                                    ' after it; the two steps must stay together and in this
                                    ' order. The value is kept in chiffre2d for row 1 of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap to the exact offset matters, because the follow-up
                                    ' tests below compare positions with = and no tolerance.
                                    ' Disabling the tile marks it as placed.
                                    triangle36_4.Top = ctrl.Top
                                    triangle36_4.Left = ctrl.Left + 30
                                    triangle36_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, look for a placed tile exactly 30 pixels to its right at the same
        ' Top. Example: a tile at Left 130 matches only a tile at Left 160.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle36_4.Left + 30 = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                    ' That tile's "g" side must show couleur 1 or 4. A match fills
                                    ' chiffre3g and sets trd1, which turns on row 2 of the form.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap above disabled the tile, so this reject moves
                                        ' it back and also re-enables it so it can be dragged
                                        ' again; no form opens.
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        triangle36_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Same idea for a placed tile exactly 53 pixels higher at the same Left. Its "b" side must
        ' show couleur 2 or 4, and a match fills chiffre4b and trh1 for row 3. Example: a tile at
        ' Top 253 matches only one at Top 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle36_4.Top - 53 = ctrl3.Top And triangle36_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        triangle36_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the even-suffix tiles (_2, _4, _6): a placed one at exactly this
        ' tile's Top and Left makes the drop invalid. It runs even when the first try snapped
        ' nothing. Because the comparison is exact, it catches only positions that agree to the
        ' pixel, as a snap produces.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile from matching itself, since
                            ' triangle36_4 has an even suffix and is part of this scan.
                            If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And ctrl4.Name <> ("triangle36_4") Then
                                ' Enabled is set both before and after the move, so the tile goes
                                ' back to triangle36_1's position free to be dragged again.
                                triangle36_4.Enabled = True
                                triangle36_4.Top = triangle36_1.Top
                                triangle36_4.Left = triangle36_1.Left
                                triangle36_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A first-try snap opens a new calculseul form. Row 1 always pairs chiffre2d with
        ' chiffre1g; rows 2 and 3 are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            Dim calculmontres As New calculseul()
            calculmontres.Show()
            ' operation picks the sign: 1 is +, 2 is -, 3 is x and 4 is :. For - and : the operand
            ' that the > comparison finds greater goes first; for example, chiffre2d = 2 against
            ' chiffre1g = 6 shows 6 then 2. Any other value of operation sets no operands or sign
            ' in this row.
            If operation = 1 Then
                calculmontres.chiffre1.Text = chiffre2d
                calculmontres.chiffre2.Text = chiffre1g
                calculmontres.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculmontres.chiffre1.Text = chiffre2d
                    calculmontres.chiffre2.Text = chiffre1g
                Else
                    calculmontres.chiffre1.Text = chiffre1g
                    calculmontres.chiffre2.Text = chiffre2d
                End If
                calculmontres.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. Example: Rnd() = 0.7 gives Int(2.4) = 2, and the
                ' operands are swapped. Randomize reseeds from the system timer first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculmontres.chiffre1.Text = chiffre2d
                    calculmontres.chiffre2.Text = chiffre1g
                Else
                    calculmontres.chiffre1.Text = chiffre1g
                    calculmontres.chiffre2.Text = chiffre2d
                End If
                calculmontres.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculmontres.chiffre1.Text = chiffre2d
                    calculmontres.chiffre2.Text = chiffre1g
                Else
                    calculmontres.chiffre1.Text = chiffre1g
                    calculmontres.chiffre2.Text = chiffre2d
                End If
                calculmontres.signe1.Text = ":"
            End If
            ' Row 2 follows the same operation rules as row 1, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculmontres.chiffre3.Text = chiffre3g
                    calculmontres.chiffre4.Text = chiffre1d
                    calculmontres.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculmontres.chiffre3.Text = chiffre3g
                        calculmontres.chiffre4.Text = chiffre1d
                    Else
                        calculmontres.chiffre3.Text = chiffre1d
                        calculmontres.chiffre4.Text = chiffre3g
                    End If
                    calculmontres.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculmontres.chiffre3.Text = chiffre3g
                        calculmontres.chiffre4.Text = chiffre1d
                    Else
                        calculmontres.chiffre3.Text = chiffre1d
                        calculmontres.chiffre4.Text = chiffre3g
                    End If
                    calculmontres.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculmontres.chiffre3.Text = chiffre3g
                        calculmontres.chiffre4.Text = chiffre1d
                    Else
                        calculmontres.chiffre3.Text = chiffre1d
                        calculmontres.chiffre4.Text = chiffre3g
                    End If
                    calculmontres.signe2.Text = ":"
                End If
            End If
            ' Row 3 uses chiffre4b against chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculmontres.chiffre5.Text = chiffre4b
                    calculmontres.chiffre6.Text = chiffre1h
                    calculmontres.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculmontres.chiffre5.Text = chiffre4b
                        calculmontres.chiffre6.Text = chiffre1h
                    Else
                        calculmontres.chiffre5.Text = chiffre1h
                        calculmontres.chiffre6.Text = chiffre4b
                    End If
                    calculmontres.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculmontres.chiffre5.Text = chiffre4b
                        calculmontres.chiffre6.Text = chiffre1h
                    Else
                        calculmontres.chiffre5.Text = chiffre1h
                        calculmontres.chiffre6.Text = chiffre4b
                    End If
                    calculmontres.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculmontres.chiffre5.Text = chiffre4b
                        calculmontres.chiffre6.Text = chiffre1h
                    Else
                        calculmontres.chiffre5.Text = chiffre1h
                        calculmontres.chiffre6.Text = chiffre4b
                    End If
                    calculmontres.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and its result. Its result box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculmontres.chiffre3.Text = "/"
                calculmontres.chiffre4.Text = "/"
                calculmontres.resultat2.Text = "/"
                calculmontres.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculmontres.chiffre5.Text = "/"
                calculmontres.chiffre6.Text = "/"
                calculmontres.resultat3.Text = "/"
                calculmontres.resultat3.Enabled = False
            End If
            ' When neither extra row is present, the total box is blanked and disabled as well,
            ' leaving only row 1 to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculmontres.total.Text = "/"
                calculmontres.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand shown gets a label made from nombrechiffre
            ' and " x"; for example, nombrechiffre = 5 gives "5 x". Rows 2 and 3 get labels only
            ' when present, so labels appear only beside filled rows.
            If chiffremultiple = 1 Then
                calculmontres.m1.Text = nombrechiffre & " x"
                calculmontres.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculmontres.m3.Text = nombrechiffre & " x"
                    calculmontres.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculmontres.m5.Text = nombrechiffre & " x"
                    calculmontres.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second try, reached only when the first snapped nothing: the tile was dropped just to
        ' the left of a placed tile. The scan is the same, but the candidate's "g" side must show
        ' couleur 1 or 4, and the target spot is 30 pixels to its left.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Top 200, Left 100 and a drop at Top 195,
                                ' Left 78 give differences of -5 and 78 - 70 = 8. The tile snaps
                                ' to Top 200, Left 70.
                                If triangle36_4.Top - ctrl.Top <= 10 And triangle36_4.Top - ctrl.Top >= -10 And triangle36_4.Left - (ctrl.Left - 30) <= 10 And triangle36_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the row 1 operand, paired with
                                        ' chiffre1d. Within this handler, only this try sets
                                        ' gauche.
                                        chiffre2g = chiffreg
                                        triangle36_4.Top = ctrl.Top
                                        triangle36_4.Left = ctrl.Left - 30
                                        triangle36_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a placed tile exactly 30 pixels further left whose "d" side shows couleur 3
            ' or 4. Example: the tile at Left 70 matches only one at Left 40. A match fills
            ' chiffre3d and sets trd2; a wrong colour undoes the drop and re-enables the tile.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_4.Left - 30 = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same upward check as in the first try: a placed tile 53 pixels higher at the same
            ' Left, whose "b" side shows couleur 2 or 4. A match fills chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle36_4.Top - 53 = ctrl3.Top And triangle36_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap guard for the second try. It works exactly as in the first try and also runs
            ' whether or not this try snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And ctrl4.Name <> ("triangle36_4") Then
                                    triangle36_4.Enabled = True
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    triangle36_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second try: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Each row follows the same
            ' operation rules and random ordering as the first form.
            If trg2 = 1 Then
                Dim calculmontre1 As New calculseul()
                calculmontre1.Show()
                If operation = 1 Then
                    calculmontre1.chiffre1.Text = chiffre2g
                    calculmontre1.chiffre2.Text = chiffre1d
                    calculmontre1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculmontre1.chiffre1.Text = chiffre2g
                        calculmontre1.chiffre2.Text = chiffre1d
                    Else
                        calculmontre1.chiffre1.Text = chiffre1d
                        calculmontre1.chiffre2.Text = chiffre2g
                    End If
                    calculmontre1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculmontre1.chiffre1.Text = chiffre2g
                        calculmontre1.chiffre2.Text = chiffre1d
                    Else
                        calculmontre1.chiffre1.Text = chiffre1d
                        calculmontre1.chiffre2.Text = chiffre2g
                    End If
                    calculmontre1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculmontre1.chiffre1.Text = chiffre2g
                        calculmontre1.chiffre2.Text = chiffre1d
                    Else
                        calculmontre1.chiffre1.Text = chiffre1d
                        calculmontre1.chiffre2.Text = chiffre2g
                    End If
                    calculmontre1.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculmontre1.chiffre3.Text = chiffre3d
                        calculmontre1.chiffre4.Text = chiffre1g
                        calculmontre1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculmontre1.chiffre3.Text = chiffre3d
                            calculmontre1.chiffre4.Text = chiffre1g
                        Else
                            calculmontre1.chiffre3.Text = chiffre1g
                            calculmontre1.chiffre4.Text = chiffre3d
                        End If
                        calculmontre1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculmontre1.chiffre3.Text = chiffre3d
                            calculmontre1.chiffre4.Text = chiffre1g
                        Else
                            calculmontre1.chiffre3.Text = chiffre1g
                            calculmontre1.chiffre4.Text = chiffre3d
                        End If
                        calculmontre1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculmontre1.chiffre3.Text = chiffre3d
                            calculmontre1.chiffre4.Text = chiffre1g
                        Else
                            calculmontre1.chiffre3.Text = chiffre1g
                            calculmontre1.chiffre4.Text = chiffre3d
                        End If
                        calculmontre1.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculmontre1.chiffre5.Text = chiffre4b
                        calculmontre1.chiffre6.Text = chiffre1h
                        calculmontre1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculmontre1.chiffre5.Text = chiffre4b
                            calculmontre1.chiffre6.Text = chiffre1h
                        Else
                            calculmontre1.chiffre5.Text = chiffre1h
                            calculmontre1.chiffre6.Text = chiffre4b
                        End If
                        calculmontre1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculmontre1.chiffre5.Text = chiffre4b
                            calculmontre1.chiffre6.Text = chiffre1h
                        Else
                            calculmontre1.chiffre5.Text = chiffre1h
                            calculmontre1.chiffre6.Text = chiffre4b
                        End If
                        calculmontre1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculmontre1.chiffre5.Text = chiffre4b
                            calculmontre1.chiffre6.Text = chiffre1h
                        Else
                            calculmontre1.chiffre5.Text = chiffre1h
                            calculmontre1.chiffre6.Text = chiffre4b
                        End If
                        calculmontre1.signe3.Text = ":"
                    End If
                End If
                ' As in the first form, a missing row gets "/" and a disabled result box, and the
                ' total is disabled when both extra rows are missing.
                If trd2 = 0 Then
                    calculmontre1.chiffre3.Text = "/"
                    calculmontre1.chiffre4.Text = "/"
                    calculmontre1.resultat2.Text = "/"
                    calculmontre1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculmontre1.chiffre5.Text = "/"
                    calculmontre1.chiffre6.Text = "/"
                    calculmontre1.resultat3.Text = "/"
                    calculmontre1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculmontre1.total.Text = "/"
                    calculmontre1.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the first form, present only beside
                ' the filled rows.
                If chiffremultiple = 1 Then
                    calculmontre1.m1.Text = nombrechiffre & " x"
                    calculmontre1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculmontre1.m3.Text = nombrechiffre & " x"
                        calculmontre1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculmontre1.m5.Text = nombrechiffre & " x"
                        calculmontre1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third try, reached only when neither side try snapped: the tile was dropped just below a
        ' placed tile, whose "b" side must show couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target spot is 53 pixels below the candidate at the same
                                ' Left, within 10 pixels each way. Example: a candidate at Top
                                ' 200, Left 100 and a drop at Top 258, Left 95 give 258 - 200 - 53
                                ' = 5 and 95 - 100 = -5.
                                If triangle36_4.Top - ctrl.Top - 53 <= 10 And triangle36_4.Top - ctrl.Top - 53 >= -10 And triangle36_4.Left - ctrl.Left <= 10 And triangle36_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile takes the candidate's Top plus 53 (253 in that
                                        ' example), so the exact-offset tests that follow measure
                                        ' from the snapped position.
                                        triangle36_4.Top = ctrl.Top + 53
                                        triangle36_4.Left = ctrl.Left
                                        triangle36_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_4.Top = triangle36_1.Top
                                        triangle36_4.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap below, look exactly 30 pixels left at the same Top for a placed tile
            ' whose "d" side shows couleur 3 or 4. A match fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_4.Left - 30 = ctrl2.Left And triangle36_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then look exactly 30 pixels right for a "g" side with couleur 1 or 4, which fills
            ' chiffre4g and trh3. In this try, row 3 comes from a side neighbour rather than from
            ' a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_4.Left + 30 = ctrl3.Left And triangle36_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_4.Top = triangle36_1.Top
                                            triangle36_4.Left = triangle36_1.Left
                                            triangle36_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the third try, with the same rule as in the two before it.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_4.Top = ctrl4.Top And triangle36_4.Left = ctrl4.Left And ctrl4.Name <> ("triangle36_4") Then
                                    triangle36_4.Enabled = True
                                    triangle36_4.Top = triangle36_1.Top
                                    triangle36_4.Left = triangle36_1.Left
                                    triangle36_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third try: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculmontre2 As New calculseul()
                calculmontre2.Show()
                If operation = 1 Then
                    calculmontre2.chiffre1.Text = chiffre2b
                    calculmontre2.chiffre2.Text = chiffre1h
                    calculmontre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculmontre2.chiffre1.Text = chiffre2b
                        calculmontre2.chiffre2.Text = chiffre1h
                    Else
                        calculmontre2.chiffre1.Text = chiffre1h
                        calculmontre2.chiffre2.Text = chiffre2b
                    End If
                    calculmontre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculmontre2.chiffre1.Text = chiffre2b
                        calculmontre2.chiffre2.Text = chiffre1h
                    Else
                        calculmontre2.chiffre1.Text = chiffre1h
                        calculmontre2.chiffre2.Text = chiffre2b
                    End If
                    calculmontre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculmontre2.chiffre1.Text = chiffre2b
                        calculmontre2.chiffre2.Text = chiffre1h
                    Else
                        calculmontre2.chiffre1.Text = chiffre1h
                        calculmontre2.chiffre2.Text = chiffre2b
                    End If
                    calculmontre2.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculmontre2.chiffre3.Text = chiffre3d
                        calculmontre2.chiffre4.Text = chiffre1g
                        calculmontre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculmontre2.chiffre3.Text = chiffre3d
                            calculmontre2.chiffre4.Text = chiffre1g
                        Else
                            calculmontre2.chiffre3.Text = chiffre1g
                            calculmontre2.chiffre4.Text = chiffre3d
                        End If
                        calculmontre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculmontre2.chiffre3.Text = chiffre3d
                            calculmontre2.chiffre4.Text = chiffre1g
                        Else
                            calculmontre2.chiffre3.Text = chiffre1g
                            calculmontre2.chiffre4.Text = chiffre3d
                        End If
                        calculmontre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculmontre2.chiffre3.Text = chiffre3d
                            calculmontre2.chiffre4.Text = chiffre1g
                        Else
                            calculmontre2.chiffre3.Text = chiffre1g
                            calculmontre2.chiffre4.Text = chiffre3d
                        End If
                        calculmontre2.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculmontre2.chiffre5.Text = chiffre4g
                        calculmontre2.chiffre6.Text = chiffre1d
                        calculmontre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculmontre2.chiffre5.Text = chiffre4g
                            calculmontre2.chiffre6.Text = chiffre1d
                        Else
                            calculmontre2.chiffre5.Text = chiffre1d
                            calculmontre2.chiffre6.Text = chiffre4g
                        End If
                        calculmontre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculmontre2.chiffre5.Text = chiffre4g
                            calculmontre2.chiffre6.Text = chiffre1d
                        Else
                            calculmontre2.chiffre5.Text = chiffre1d
                            calculmontre2.chiffre6.Text = chiffre4g
                        End If
                        calculmontre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculmontre2.chiffre5.Text = chiffre4g
                            calculmontre2.chiffre6.Text = chiffre1d
                        Else
                            calculmontre2.chiffre5.Text = chiffre1d
                            calculmontre2.chiffre6.Text = chiffre4g
                        End If
                        calculmontre2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and disabled in the same way as in the other
                ' two forms.
                If trd3 = 0 Then
                    calculmontre2.chiffre3.Text = "/"
                    calculmontre2.chiffre4.Text = "/"
                    calculmontre2.resultat2.Text = "/"
                    calculmontre2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculmontre2.chiffre5.Text = "/"
                    calculmontre2.chiffre6.Text = "/"
                    calculmontre2.resultat3.Text = "/"
                    calculmontre2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculmontre2.total.Text = "/"
                    calculmontre2.total.Enabled = False
                End If
                ' Multiplier labels again appear only on row 1 and on the extra rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    calculmontre2.m1.Text = nombrechiffre & " x"
                    calculmontre2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculmontre2.m3.Text = nombrechiffre & " x"
                        calculmontre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculmontre2.m5.Text = nombrechiffre & " x"
                        calculmontre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No try snapped, so the tile returns to triangle36_1's position. It was not disabled on
        ' this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_4.Top = triangle36_1.Top
            triangle36_4.Left = triangle36_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows the new count in
        ' compteur. Rejected drops have already left the handler, and drops that matched nothing
        ' do not change the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
