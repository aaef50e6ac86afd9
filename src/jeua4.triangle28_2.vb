' Drops the triangle28_2 tile among tiles already placed in Panel1 and turns each matching edge
' into an arithmetic exercise. On release it scans for disabled tiles named triangleN_M and snaps
' beside or below the first one whose facing edge colour fits. It then checks the tile's other two
' edges against neighbours at exact offsets. Colour and digit lookups go through couleur_triangle
' and chiffrage: the code sets couleur1 or chiffre first, then reads couleur or
' chiffred/chiffreg/chiffreb. Each accepted edge fills one row of a new calculseul form using the
' shared operation, chiffremultiple and nombrechiffre values. A rejected drop returns the tile to
' triangle28_1's position, and a successful one increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of the dragged tile. Right button swaps in triangle28_3 and left button
    ''' ends the drag. Every release but a right one then tries three placements in order: 30 px
    ''' right of a placed tile, 30 px left, then 53 px below. Later cases run only if earlier ones
    ''' did not snap.
    ''' </summary>
    Private Sub triangle28_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_2.MouseUpEvent
        ' Right button hides this tile and shows triangle28_3 in its place. The snapping code below
        ' does not run afterwards on triangle28_2.
        If e.button = 2 Then
            ' Only visibility and z-order change here. Position, Enabled, the tr flags and
            ' compteurtriangle are left exactly as they were.
            triangle28_2.Visible = False
            triangle28_3.Visible = True
            triangle28_3.BringToFront()
            Exit Sub
        End If
        ' Only button value 1 clears _mouseDown. Any value other than 1 or 2 also falls through to
        ' the snapping code, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The nine flags record which edges matched on this release. trg1, trg2 and trg3 mark the
        ' main snap for the right, left and below cases; trd* and trh* mark the second and third
        ' edge of that case. They must start at 0 because later blocks test them to choose a case
        ' and to fill or blank the calculseul rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own digits for its g, d and h edges. Each is paired with the
        ' facing edge of a neighbour: g with a neighbour's d, d with a neighbour's g, and h with a
        ' neighbour's b. For example, under addition a neighbour showing 3 on its d edge yields
        ' the row 3 + 8.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 7
        'DOUBLE
        For a = 1 To 61
            ' Only the odd suffixes 1, 3 and 5 are searched as snap targets, for every prefix from
            ' 1 to 61. Each built name is compared against every control in Panel1, so a name with
            ' no matching control simply never matches.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is the same state this handler gives
                        ' the tile when it snaps. The tile must also have been dropped at least
                        ' one tile height above socle1: with socle1.Top 500 and triangle1_1.Height
                        ' 53, Top must be under 447.
                        If ctrl.Enabled = False And triangle28_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest of the name, so "triangle12_3" gives "coul12_3d". The
                            ' trailing letter selects which edge's colour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' This is the right-side window: the tile's Top must be within 10 px
                            ' of the candidate's, and its Left within 10 px of candidate.Left +
                            ' 30. For a candidate at Left 100, Top 50, a drop at Left 137, Top 45
                            ' gives offsets 7 and -5, so the tile snaps to Left 130, Top 50.
                            If triangle28_2.Top - ctrl.Top <= 10 And triangle28_2.Top - ctrl.Top >= -10 And (triangle28_2.Left - (ctrl.Left + 30) <= 10 And triangle28_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour 4 is accepted alongside 1, just as it is accepted
                                ' alongside 2 and 3 in the other edge checks. Any other colour
                                ' rejects the drop outright: the tile returns to triangle28_1, and
                                ' the left and below cases are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre must be set before chiffrage runs. The result is
                                    ' copied out of chiffred at once because every later lookup
                                    ' reuses the same fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle28_2.Top = ctrl.Top
                                    triangle28_2.Left = ctrl.Left + 30
                                    ' Enabled = False is the same mark this handler requires of
                                    ' every neighbour. The scan continues after the snap, testing
                                    ' the remaining candidates against the new position.
                                    triangle28_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile snapped, this looks for a placed tile exactly 30 px to its right. Equality
        ' is exact here, with no ±10 window, so only a tile sitting precisely at that offset
        ' counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle28_2.Left + 30 = ctrl2.Left And triangle28_2.Top = ctrl2.Top Then
                                    ' The right neighbour's g edge faces this tile's d edge and
                                    ' must be colour 3 or 4. A mismatch undoes the snap,
                                    ' re-enabling the tile as well as moving it back, because it
                                    ' was disabled above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is later shown against chiffre1d in row 2 of
                                        ' the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        triangle28_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This checks the third edge in the right case. It looks for a placed tile exactly 53 px
        ' above and at the same Left, and tests that tile's b edge for colour 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Top - 53 = ctrl3.Top means the neighbour is 53 px higher. For
                                ' example, a tile at Top 153 matches a placed tile at Top 100.
                                If triangle28_2.Top - 53 = ctrl3.Top And triangle28_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        triangle28_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'opération_signe_resultat
        'DOUBLE
        For h = 1 To 61
            ' This overlap guard covers the even suffixes 2, 4 and 6: a disabled tile at exactly
            ' the same Top and Left undoes the drop. It runs whether or not the right case
            ' snapped. An unsnapped tile lying exactly on such a tile therefore exits here before
            ' the left and below cases are tried. The name test keeps the tile from matching
            ' itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And ctrl4.Name <> "triangle28_2" Then
                                ' Exiting here also skips the calculseul form and the counter, so
                                ' an undone placement adds no exercise.
                                triangle28_2.Enabled = True
                                triangle28_2.Top = triangle28_1.Top
                                triangle28_2.Left = triangle28_1.Left
                                triangle28_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful placement, and its
            ' labels are filled after Show.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' Row 1 pairs the neighbour's chiffre2d with this tile's chiffre1g (8). Operation 1
            ' keeps the neighbour first, 2 and 4 put the larger value first, and 3 chooses the
            ' order at random. Any other operation value leaves row 1 without a sign.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger operand first keeps subtraction from going negative:
                ' chiffre2d 3 against 8 shows 8 - 3. On a tie the Else branch runs, which shows
                ' the same two values.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal odds, which decides which operand comes first. Randomize reseeds
                ' from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule, so 2 and 8 appear as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only if the right neighbour matched. It pairs that neighbour's
            ' chiffre3g with chiffre1d (1), using the same ordering rules per operation as row 1.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 uses chiffre4b from the tile above, paired with chiffre1h (7).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Under subtraction, chiffre4b 2 against 7 shows 7 - 2.
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' Unmatched rows are blanked with "/" and their result box is disabled, so only
            ' existing exercises can be answered. Row 1 is always present because this block runs
            ' only when trg1 is 1.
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
            ' The total is disabled only when rows 2 and 3 are both absent, leaving a single
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each present row show nombrechiffre
            ' followed by " x", so nombrechiffre 3 gives "3 x". Rows 2 and 3 get these labels only
            ' if they exist.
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
        ' The left case is reached only when the right case found no candidate in its window. A
        ' colour mismatch there would already have exited.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_2.Top < socle1.Top - triangle1_1.Height Then
                                ' In this case the candidate's g edge is tested, because it faces
                                ' this tile's d edge. Its colour must be 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The window centres on candidate.Left - 30: a candidate at Left
                                ' 100 accepts drops with Left from 60 to 80, and the tile then
                                ' snaps to Left 70.
                                If triangle28_2.Top - ctrl.Top <= 10 And triangle28_2.Top - ctrl.Top >= -10 And (triangle28_2.Left - (ctrl.Left - 30) <= 10 And triangle28_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_2.Top = ctrl.Top
                                        triangle28_2.Left = ctrl.Left - 30
                                        triangle28_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this left case and is never
                                        ' cleared anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This checks the second edge of the left case. A placed tile exactly 30 px further
            ' left is tested on its d edge for colour 1 or 4 and supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' A tile at Left 70 looks for a placed tile at Left 40 with
                                    ' the same Top.
                                    If triangle28_2.Left - 30 = ctrl2.Left And triangle28_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third edge again looks 53 px above on the b edge. chiffre4b is the same field
            ' the right case uses for its third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle28_2.Top - 53 = ctrl3.Top And triangle28_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard as in the right case. Because it runs after the left
            ' case, it can undo a left snap, or bounce an unsnapped tile before the below case is
            ' tried.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And ctrl4.Name <> "triangle28_2" Then
                                    triangle28_2.Enabled = True
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    triangle28_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form rows mirror the right case with the sides swapped. Row 1 is chiffre2g
            ' against chiffre1d (1), row 2 is chiffre3d against chiffre1g (8), and row 3 is
            ' chiffre4b against chiffre1h (7).
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Under subtraction, chiffre2g 5 against chiffre1d 1 shows 5 - 1. With
                    ' chiffre2g 0 the order flips to 1 - 0.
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules are the same as in the right case, driven here by trd2 and
                ' trh2.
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
        ' The below case is tried only when neither side case snapped and no earlier guard exited.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window expects the tile 53 px below the candidate. For a
                                ' candidate at Top 100, Left 200, a drop at Top 160, Left 195
                                ' gives 160 - 100 - 53 = 7 and -5, so the tile snaps to Top 153,
                                ' Left 200.
                                If triangle28_2.Top - ctrl.Top - 53 <= 10 And triangle28_2.Top - ctrl.Top - 53 >= -10 And (triangle28_2.Left - ctrl.Left <= 10 And triangle28_2.Left - ctrl.Left >= -10) Then
                                    ' The candidate's b edge must be colour 2 or 4. Its digit,
                                    ' chiffre2b, is paired with this tile's chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle28_2.Top = ctrl.Top + 53
                                        triangle28_2.Left = ctrl.Left
                                        triangle28_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here the second and third edges are side neighbours. A tile 30 px to the left is
            ' tested on its d edge and feeds chiffre3d; a tile 30 px to the right is tested on its
            ' g edge and feeds chiffre4g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle28_2.Left - 30 = ctrl2.Left And triangle28_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' This right neighbour's g edge must be colour 3 or 4. Its
                                    ' digit fills row 3 in place of an above neighbour.
                                    If triangle28_2.Left + 30 = ctrl3.Left And triangle28_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the last overlap guard. If it fires, the tile falls back to triangle28_1 and
            ' the counter stays unchanged.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And ctrl4.Name <> "triangle28_2" Then
                                    triangle28_2.Enabled = True
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    triangle28_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2b with chiffre1h (7), row 2 pairs chiffre3d with chiffre1g (8),
            ' and row 3 pairs chiffre4g with chiffre1d (1).
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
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
                        mul = Int(2 * Rnd() + 1)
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
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Row 2 is blanked when no left neighbour matched, and row 3 when no right
                ' neighbour matched.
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
        ' This is reached only when no case snapped and no early exit fired. Drops outside every
        ' window, including any at or below the socle1 limit, return to triangle28_1.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_2.Top = triangle28_1.Top
            triangle28_2.Left = triangle28_1.Left
        End If
        ' At most one trg flag can be 1, because each later case runs only while the earlier flags
        ' are still 0. A placement therefore adds exactly 1: compteurtriangle 4 becomes 5, and
        ' compteur shows "5".
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
