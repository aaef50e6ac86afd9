' Handles releasing the draggable triangle49_6 piece on panel1: a right click swaps it for
' triangle49_1, and a left-button drop tries to snap it next to a piece already placed. Three
' placements are tried in order, each only if the earlier ones found nothing: to the right of a
' placed piece, to its left, and below it, each within 10 pixels of the target spot. After a snap,
' it looks for placed neighbours on the piece's other sides. It checks each touching side's value
' through couleur_triangle, reads that side's number through chiffrage, and pairs the number with
' one of the piece's own side values. If every check passes, a calculseul form opens with one
' arithmetic exercise per touching pair, using the sign chosen by operation, and the placement
' counter goes up; any rejection sends the piece back to triangle49_1's position. Nearly all the
' state, such as the tr flags, the chiffre values and couleur, lives in variables declared outside
' this method and is shared with those helper routines.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

#Region "triangle49_6 Events"

    ''' <summary>
    ''' Runs on release of any mouse button over the piece. Only e.button values 1 and 2 get their
    ''' own handling, and any other button still goes through the drop logic with _mouseDown left as
    ''' it was.
    ''' </summary>
    Private Sub triangle49_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_6.MouseUpEvent
        ' There is one result form per placement kind: resultat1 for a drop to the right of a
        ' placed piece, resultat2 for a drop to its left, and resultat3 for a drop below it. At
        ' most one is created per release, because each later placement runs only when the earlier
        ' ones did not snap.
        Dim resultat1 As calculseul
        Dim resultat2 As calculseul
        Dim resultat3 As calculseul
        ' The right button hides this piece and brings triangle49_1 to the front in its place. The
        ' drop logic below does not run for triangle49_6 afterwards.
        If e.button = 2 Then
            triangle49_6.Visible = False
            triangle49_1.Visible = True
            triangle49_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; the drop checks below then work from the
        ' position where the piece was released.
        If e.button = 1 Then _mouseDown = False
        ' All nine match flags start at 0 on every release. Later blocks test them to decide which
        ' searches run and which rows of the result form are filled, so a value left over from an
        ' earlier release would be taken as a match.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own values on its g, d and h sides, fixed for triangle49_6. Each
        ' exercise pairs one of them with the facing side of a neighbour: g with a neighbour's d,
        ' d with a neighbour's g, and h with a neighbour's b.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 1
        ' First placement: look through every placed piece named triangle1 to triangle61 with
        ' suffix 1, 3 or 5 for one whose spot 30 pixels to its right, at the same height, is near
        ' where the piece was dropped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is rebuilt for every pair and compared with each control in panel1, so
                ' names that match no control are skipped.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed. The same height
                        ' test, against socle1.top minus the height of triangle1_1, guards all
                        ' three placements, so a drop at or below that line matches nothing and
                        ' ends at the return home near the end of the method.
                        If ctrl.Enabled = False And triangle49_6.Top < (socle1.top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix, so
                            ' triangle12_3 gives coul12_3d. couleur_triangle is then called with
                            ' couleur1 set, and couleur is read after it; this happens for every
                            ' placed candidate, before the distance test.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()
                            ' The drop matches when it is within 10 pixels both ways of the spot
                            ' (ctrl.Left + 30, ctrl.Top). With ctrl at Left 200, Top 100 and a
                            ' release at Left 236, Top 95, the differences are 236 - 230 = 6 and
                            ' 95 - 100 = -5, both in range, so the piece snaps to Left 230, Top
                            ' 100.
                            If (triangle49_6.Top - ctrl.Top <= 10 And triangle49_6.Top - ctrl.Top >= -10) And (triangle49_6.Left - (ctrl.Left + 30) <= 10 And triangle49_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Any couleur from 1 to 4 is accepted on the neighbour's d side.
                                ' Another value sends the piece home and ends the handler at once,
                                ' without trying the remaining candidates.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    ' chiffrage is called with chiffre naming the same side, and
                                    ' the number it leaves in chiffred is kept as the neighbour's
                                    ' value for the first exercise row.
                                    chiffre2d = chiffred
                                    ' Snapping gives the piece coordinates taken exactly from its
                                    ' neighbour, and the exact-equality neighbour searches below
                                    ' compare against these coordinates.
                                    triangle49_6.Top = ctrl.Top
                                    triangle49_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is what makes
                                    ' other drops see it as a neighbour. The search goes on after
                                    ' a snap, so a later candidate near the new position can snap
                                    ' it again and overwrite chiffre2d.
                                    triangle49_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Moving the piece to triangle49_1's position is how every
                                    ' rejection in this handler undoes the drop.
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, look for a placed piece exactly 30 pixels to its right at the
        ' same Top. This comparison has no ±10 tolerance, so only a piece at exactly that offset
        ' counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                If triangle49_6.Left + 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                    ' A neighbour's g side accepts only couleur 1 or 4. On a
                                    ' mismatch the piece is enabled again, undoing the snap,
                                    ' before it goes home.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        triangle49_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a placed piece directly above: its Top must be exactly 53 less than this
        ' piece's Top, at the same Left. Its b side must give couleur 3 or 4, and its number goes
        ' to chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()
                                If triangle49_6.Top - 53 = ctrl3.Top And triangle49_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        triangle49_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on the pieces with suffix 2, 4 or 6: if a placed one already sits at
        ' exactly this Top and Left, the drop is refused and the piece goes home. It runs even
        ' when nothing snapped and before any result form opens, so a refused drop shows no
        ' exercise and does not raise the counter.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips triangle49_6 itself, which is disabled after
                            ' snapping and always sits at its own position.
                            If (triangle49_6.Top = ctrl4.Top) And (triangle49_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle49_6" Then
                                triangle49_6.Enabled = True
                                triangle49_6.Top = triangle49_1.Top
                                triangle49_6.Left = triangle49_1.Left
                                triangle49_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A successful right-hand placement opens a new calculseul form. Show does not block, so
        ' the handler keeps filling the form's fields after it appears. The first row always
        ' exists and pairs the neighbour's chiffre2d with the piece's chiffre1g.
        If trg1 = 1 Then
            resultat1 = New calculseul
            resultat1.Show()
            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. For - the
            ' larger value is written first, so with chiffre2d 5 and chiffre1g 2 the row reads 5 -
            ' 2. With equal values the Else branch puts chiffre1g first, which shows the same
            ' numbers.
            If operation = 1 Then
                resultat1.chiffre1.Text = chiffre2d
                resultat1.chiffre2.Text = chiffre1g
                resultat1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If
                resultat1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2, and it chooses which factor is
                ' written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If
                resultat1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If
                resultat1.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with the piece's chiffre1d, under the same sign and ordering
            ' rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat1.chiffre3.Text = chiffre3g
                    resultat1.chiffre4.Text = chiffre1d
                    resultat1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If
                    resultat1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If
                    resultat1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If
                    resultat1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's chiffre4b with the piece's chiffre1h,
            ' again under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat1.chiffre5.Text = chiffre4b
                    resultat1.chiffre6.Text = chiffre1h
                    resultat1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If
                    resultat1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If
                    resultat1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If
                    resultat1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows / in both operands and in its answer box, which is
            ' disabled. Here resultat2 and resultat3 after the dot are members of the calculseul
            ' form, not the local form variables with the same names.
            If trd1 = 0 Then
                resultat1.chiffre3.Text = "/"
                resultat1.chiffre4.Text = "/"
                resultat1.resultat2.Text = "/"
                resultat1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat1.chiffre5.Text = "/"
                resultat1.chiffre6.Text = "/"
                resultat1.resultat3.Text = "/"
                resultat1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, which leaves the
            ' form with a single exercise.
            If trd1 = 0 And trh1 = 0 Then
                resultat1.total.Text = "/"
                resultat1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Labels of empty rows keep whatever the form already holds.
            If chiffremultiple = 1 Then
                resultat1.m1.Text = nombrechiffre & " x"
                resultat1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat1.m3.Text = nombrechiffre & " x"
                    resultat1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat1.m5.Text = nombrechiffre & " x"
                    resultat1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement, tried only when the first did not snap: the piece goes 30 pixels to
        ' the left of a placed piece, at the same height.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_6.Top < (socle1.top - triangle1_1.Height) Then
                                ' Here the candidate's g side is tested, and only couleur 1 or 4
                                ' is accepted, the same rule used for g sides elsewhere in this
                                ' handler.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The tolerance is the same as before, around (ctrl.Left - 30,
                                ' ctrl.Top). With ctrl at Left 200, a release at Left 165 gives
                                ' 165 - 170 = -5, and the piece snaps to 170.
                                If (triangle49_6.Top - ctrl.Top <= 10 And triangle49_6.Top - ctrl.Top >= -10) And (triangle49_6.Left - (ctrl.Left - 30) <= 10 And triangle49_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_6.Top = ctrl.Top
                                        triangle49_6.Left = ctrl.Left - 30
                                        triangle49_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement and is not
                                        ' read anywhere in this method.
                                        gauche = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a placed piece exactly 30 pixels to the left. Its d side may give any
            ' couleur from 1 to 4, and its number becomes chiffre3d, which is later paired with
            ' the piece's chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle49_6.Left - 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This upper-neighbour check is the same as in the first placement and fills chiffre4b
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()
                                    If triangle49_6.Top - 53 = ctrl3.Top And triangle49_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap refusal as after the first placement; it comes before the result
            ' form below is created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle49_6.Top = ctrl4.Top) And (triangle49_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle49_6" Then
                                    triangle49_6.Enabled = True
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Result form for the left placement: row one pairs chiffre2g with chiffre1d, row two
            ' pairs chiffre3d with chiffre1g, and row three pairs chiffre4b with chiffre1h. Each
            ' row follows the sign and ordering rules of the first form.
            If trg2 = 1 Then
                resultat2 = New calculseul
                resultat2.Show()
                If operation = 1 Then
                    resultat2.chiffre1.Text = chiffre2g
                    resultat2.chiffre2.Text = chiffre1d
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = ":"
                End If
                ' The second row appears only if a left neighbour was found in the exact-offset
                ' search.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre5.Text = chiffre4b
                        resultat2.chiffre6.Text = chiffre1h
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = ":"
                    End If
                End If
                ' Empty rows, the total box and the m labels are handled as in the first form.
                If trd2 = 0 Then
                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    resultat2.m1.Text = nombrechiffre & " x"
                    resultat2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat2.m3.Text = nombrechiffre & " x"
                        resultat2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat2.m5.Text = nombrechiffre & " x"
                        resultat2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, only when neither side placement snapped: the piece goes directly below
        ' a placed piece whose b side gives couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_6.Top < (socle1.top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                Call couleur_triangle()
                                ' The drop is accepted when it is within 10 pixels of the spot 53
                                ' below the candidate and within 10 of the candidate's Left. With
                                ' the candidate at Top 100 and a release at Top 160, 160 - 100 -
                                ' 53 = 7, so the piece snaps to Top 153.
                                If (triangle49_6.Top - ctrl.Top) - 53 <= 10 And (triangle49_6.Top - ctrl.Top) - 53 >= -10 And (triangle49_6.Left - ctrl.Left <= 10 And triangle49_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle49_6.Top = ctrl.Top + 53
                                        triangle49_6.Left = ctrl.Left
                                        triangle49_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_6.Top = triangle49_1.Top
                                        triangle49_6.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a left neighbour exactly 30 pixels to the left at the new Top, with any
            ' couleur from 1 to 4 on its d side; its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle49_6.Left - 30 = ctrl2.Left And triangle49_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Look for a right neighbour exactly 30 pixels to the right, with couleur 1 or 4 on
            ' its g side; its number goes to chiffre4g. The piece above is the one this piece
            ' snapped under, so this placement searches only sideways.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle49_6.Left + 30 = ctrl3.Left And triangle49_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle49_6.Top = triangle49_1.Top
                                            triangle49_6.Left = triangle49_1.Left
                                            triangle49_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap refusal runs again before the form is shown.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle49_6.Top = ctrl4.Top) And (triangle49_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle49_6" Then
                                    triangle49_6.Enabled = True
                                    triangle49_6.Top = triangle49_1.Top
                                    triangle49_6.Left = triangle49_1.Left
                                    triangle49_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Result form for the placement below: row one pairs chiffre2b with chiffre1h, row two
            ' pairs chiffre3d with chiffre1g, and row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                resultat3 = New calculseul
                resultat3.Show()
                If operation = 1 Then
                    resultat3.chiffre1.Text = chiffre2b
                    resultat3.chiffre2.Text = chiffre1h
                    resultat3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre3.Text = chiffre3d
                        resultat3.chiffre4.Text = chiffre1g
                        resultat3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre5.Text = chiffre4g
                        resultat3.chiffre6.Text = chiffre1d
                        resultat3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = ":"
                    End If
                End If

                ' Empty rows, the total box and the m labels are handled as in the other two
                ' forms.
                If trd3 = 0 Then
                    resultat3.chiffre3.Text = "/"
                    resultat3.chiffre4.Text = "/"
                    resultat3.resultat2.Text = "/"
                    resultat3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    resultat3.chiffre5.Text = "/"
                    resultat3.chiffre6.Text = "/"
                    resultat3.resultat3.Text = "/"
                    resultat3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    resultat3.total.Text = "/"
                    resultat3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultat3.m1.Text = nombrechiffre & " x"
                    resultat3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat3.m3.Text = nombrechiffre & " x"
                        resultat3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat3.m5.Text = nombrechiffre & " x"
                        resultat3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement snapped, which includes every drop below the height line. The piece returns
        ' to triangle49_1's position and was never disabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_6.Top = triangle49_1.Top
            triangle49_6.Left = triangle49_1.Left
        End If
        ' A match flag is still set here only after all rejections have been passed, so each
        ' accepted release adds exactly one to compteurtriangle, which compteur then displays.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

#End Region

End Class
