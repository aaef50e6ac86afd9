' Handles the drop of the piece triangle26_2 on Panel1 and either snaps it next to pieces already
' on the board or sends it back to the position of triangle26_1. The code treats any disabled
' control as a placed piece. A drop is tried in up to three exclusive ways: beside a placed piece
' on its left, beside one on its right, or below one. For each way it checks colour codes and
' reads numbers through the shared fields couleur1/couleur and chiffre, using the helpers
' couleur_triangle and chiffrage. When the piece is anchored, a new calculseul form is opened with
' one to three two-number exercises built from `operation`, and the shared counter
' compteurtriangle goes up by one.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release over triangle26_2. Every exit either leaves the piece snapped
    ''' and disabled with a calculseul form open, or puts it back at triangle26_1's Top/Left. The
    ''' right-button swap and the Exit Sub paths skip both the form and the counter. The flags
    ''' trg1..trh3 and the chiffre* values are shared fields, and this handler overwrites them on
    ''' each drop.
    ''' </summary>
    Private Sub triangle26_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_2.MouseUpEvent
        ' The right button hides this piece and shows triangle26_3 in front. The placement checks
        ' below do not run for this drop.
        If e.button = 2 Then
            triangle26_2.Visible = False
            triangle26_3.Visible = True
            triangle26_3.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release with any other button value except 2 still
        ' runs all the placement checks below and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The flags must be cleared on every drop. If they were not, results left over from a
        ' previous drop could open the form, add rows or raise the counter. trgN marks that
        ' anchoring way N succeeded. trdN and trhN mark that the second and the third neighbour
        ' were found for that same way.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three fixed numbers of this piece. In the form, chiffre1g is paired with
        ' the number read from the piece on its left, chiffre1d with the piece on its right, and
        ' chiffre1h with the piece above. With these values, a left neighbour read as 3 under
        ' operation 1 gives the row 3 + 4.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 8
        ' This is the first way: the anchor is a placed piece on the left. Only odd suffixes (_1,
        ' _3, _5) are searched as neighbours, for rows 1 to 61. Because Panel1.Controls is matched
        ' by name, a generated name with no control simply finds nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A drop whose Top is not above socle1.Top minus one piece height
                        ' (triangle1_1.Height) never finds an anchor in this handler. It then
                        ' falls through to the return-home step near the end.
                        If ctrl.Enabled = False And triangle26_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) removes the 8-character prefix "triangle", so
                            ' "triangle12_3" gives "coul12_3d". The only input handed to
                            ' couleur_triangle is this shared couleur1, and couleur is read
                            ' afterwards. The call happens for every placed odd piece, even one
                            ' far from the drop.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop must lie within 10 px, inclusive, of the spot 30 px to the
                            ' right of the candidate, on both axes. Example: a candidate at Left
                            ' 200 and Top 100, with a drop at Left 236 and Top 95, gives 236 - 230
                            ' = 6 and 95 - 100 = -5. Both are within range, so the piece snaps to
                            ' Left 230, Top 100.
                            If triangle26_2.Top - ctrl.Top <= 10 And triangle26_2.Top - ctrl.Top >= -10 And triangle26_2.Left - (ctrl.Left + 30) <= 10 And triangle26_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' With suffix d, only codes 1 and 4 are accepted. Code 4 is
                                ' accepted by every check in this handler. Any other code sends
                                ' the piece home.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage gets the same name through the shared field
                                    ' chiffre, and its result is taken from chiffred. That result
                                    ' is copied into chiffre2d at once, because the later checks
                                    ' call chiffrage again.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates. The later neighbour and
                                    ' occupancy checks compare with strict equality, so they only
                                    ' match when this alignment is exact.
                                    triangle26_2.Top = ctrl.Top
                                    triangle26_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The occupancy scan
                                    ' below excludes it by name, so it does not count as a clash
                                    ' with itself.
                                    triangle26_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejecting sends the piece home and exits, so no form opens
                                    ' and the counter is not raised.
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second neighbour is searched only after an anchor on the left. It is an odd piece
        ' exactly 30 px to the right on the same Top, read with suffix g. Exact equality works
        ' here because both positions come from snapping.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle26_2.Left + 30 = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                    ' With suffix g, only codes 3 and 4 are accepted. On a match,
                                    ' the number goes into chiffre3g, which fills row 2 of the
                                    ' form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection comes after the snap has disabled the
                                        ' piece, so the piece must be re-enabled here. Otherwise
                                        ' it would stay at home but look placed to every later
                                        ' disabled-control scan.
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        triangle26_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third neighbour is an odd piece exactly 53 px higher at the same Left, read with
        ' suffix b, with codes 2 or 4 accepted. Its number, in chiffre4b, fills row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle26_2.Top - 53 = ctrl3.Top And triangle26_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        triangle26_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This rejects a spot already held by a placed even-suffix piece at exactly the same Top
        ' and Left. It runs even when trg1 = 0, and then it compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And ctrl4.Name <> "triangle26_2" Then
                                triangle26_2.Enabled = True
                                triangle26_2.Top = triangle26_1.Top
                                triangle26_2.Left = triangle26_1.Left
                                triangle26_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only when the piece is anchored on the left. Row 1 pairs the left
        ' neighbour's number chiffre2d with chiffre1g.
        If trg1 = 1 Then
            ' A new calculseul is created on each successful drop. Show is non-modal, so the
            ' handler keeps running and fills in the fields after the form appears.
            Dim pg_seul As New calculseul

            pg_seul.Show()

            ' The sign comes from operation: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". Any other value leaves the operand and sign fields as the form sets them.
            If operation = 1 Then
                pg_seul.chiffre1.Text = chiffre2d
                pg_seul.chiffre2.Text = chiffre1g
                pg_seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":", the larger operand goes first. Example: with chiffre2d = 3 and
                ' chiffre1g = 4, the row reads 4 and 3.
                If chiffre2d > chiffre1g Then
                    pg_seul.chiffre1.Text = chiffre2d
                    pg_seul.chiffre2.Text = chiffre1g
                Else
                    pg_seul.chiffre1.Text = chiffre1g
                    pg_seul.chiffre2.Text = chiffre2d
                End If
                pg_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() returns a value below 1, so Int(2 * Rnd() + 1) is always 1 or 2. This
                ' picks the operand order for "x" at random. Randomize reseeds the generator
                ' before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    pg_seul.chiffre1.Text = chiffre2d
                    pg_seul.chiffre2.Text = chiffre1g
                Else
                    pg_seul.chiffre1.Text = chiffre1g
                    pg_seul.chiffre2.Text = chiffre2d
                End If
                pg_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    pg_seul.chiffre1.Text = chiffre2d
                    pg_seul.chiffre2.Text = chiffre1g
                Else
                    pg_seul.chiffre1.Text = chiffre1g
                    pg_seul.chiffre2.Text = chiffre2d
                End If
                pg_seul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d. It uses the
            ' same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    pg_seul.chiffre3.Text = chiffre3g
                    pg_seul.chiffre4.Text = chiffre1d
                    pg_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        pg_seul.chiffre3.Text = chiffre3g
                        pg_seul.chiffre4.Text = chiffre1d
                    Else
                        pg_seul.chiffre3.Text = chiffre1d
                        pg_seul.chiffre4.Text = chiffre3g
                    End If
                    pg_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        pg_seul.chiffre3.Text = chiffre3g
                        pg_seul.chiffre4.Text = chiffre1d
                    Else
                        pg_seul.chiffre3.Text = chiffre1d
                        pg_seul.chiffre4.Text = chiffre3g
                    End If
                    pg_seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        pg_seul.chiffre3.Text = chiffre3g
                        pg_seul.chiffre4.Text = chiffre1d
                    Else
                        pg_seul.chiffre3.Text = chiffre1d
                        pg_seul.chiffre4.Text = chiffre3g
                    End If
                    pg_seul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    pg_seul.chiffre5.Text = chiffre4b
                    pg_seul.chiffre6.Text = chiffre1h
                    pg_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        pg_seul.chiffre5.Text = chiffre4b
                        pg_seul.chiffre6.Text = chiffre1h
                    Else
                        pg_seul.chiffre5.Text = chiffre1h
                        pg_seul.chiffre6.Text = chiffre4b
                    End If
                    pg_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        pg_seul.chiffre5.Text = chiffre4b
                        pg_seul.chiffre6.Text = chiffre1h
                    Else
                        pg_seul.chiffre5.Text = chiffre1h
                        pg_seul.chiffre6.Text = chiffre4b
                    End If
                    pg_seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        pg_seul.chiffre5.Text = chiffre4b
                        pg_seul.chiffre6.Text = chiffre1h
                    Else
                        pg_seul.chiffre5.Text = chiffre1h
                        pg_seul.chiffre6.Text = chiffre4b
                    End If
                    pg_seul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is shown as "/" and its result box is disabled. The total
            ' box is blanked only when both rows 2 and 3 are missing, so a drop with a single
            ' exercise has no total.
            If trd1 = 0 Then
                pg_seul.chiffre3.Text = "/"
                pg_seul.chiffre4.Text = "/"
                pg_seul.resultat2.Text = "/"
                pg_seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                pg_seul.chiffre5.Text = "/"
                pg_seul.chiffre6.Text = "/"
                pg_seul.resultat3.Text = "/"
                pg_seul.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                pg_seul.total.Text = "/"
                pg_seul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label of the rows shown gets the text
            ' nombrechiffre followed by " x". Rows shown as "/" keep their own labels.
            If chiffremultiple = 1 Then
                pg_seul.m1.Text = nombrechiffre & " x"
                pg_seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    pg_seul.m3.Text = nombrechiffre & " x"
                    pg_seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    pg_seul.m5.Text = nombrechiffre & " x"
                    pg_seul.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If


        '----------------------------------------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------------------------------------
        '------------------------------------------on vérifie pour savoir quelle colonne on a dropper au centre de piece pour les criteres gauches---------------


        If trg1 = 0 Then
            ' This is the second way, tried only when no anchor was found on the left. The anchor
            ' is a placed odd piece to the right. The piece sits 30 px to its left, and the
            ' anchor's suffix-g number is paired with chiffre1d.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: a candidate at Left 200 and a drop at Left 175 give 175
                                ' - (200 - 30) = 5, which is within range. The piece then snaps to
                                ' Left 170 at the candidate's Top.
                                If triangle26_2.Top - ctrl.Top <= 10 And triangle26_2.Top - ctrl.Top >= -10 And triangle26_2.Left - (ctrl.Left - 30) <= 10 And triangle26_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        chiffre2g = chiffreg
                                        triangle26_2.Top = ctrl.Top
                                        triangle26_2.Left = ctrl.Left - 30
                                        triangle26_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour here is the placed odd piece exactly 30 px to the left, read
            ' with suffix d and codes 1 or 4. Its number, in chiffre3d, is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle26_2.Left - 30 = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper neighbour check uses the same geometry and codes as in the first way. It
            ' reuses the shared chiffre4b and sets its own flag, trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle26_2.Top - 53 = ctrl3.Top And triangle26_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupancy rejection as in the first way, now applied to the
            ' position chosen by the second way.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And ctrl4.Name <> "triangle26_2" Then
                                    triangle26_2.Enabled = True
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left
                                    triangle26_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows for the second way are: chiffre2g with chiffre1d, then chiffre3d with
            ' chiffre1g, then chiffre4b with chiffre1h. Each uses the same sign and ordering rules
            ' as above.
            If trg2 = 1 Then
                Dim pg_seul As New calculseul

                pg_seul.Show()

                If operation = 1 Then
                    pg_seul.chiffre1.Text = chiffre2g
                    pg_seul.chiffre2.Text = chiffre1d
                    pg_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        pg_seul.chiffre1.Text = chiffre2g
                        pg_seul.chiffre2.Text = chiffre1d
                    Else
                        pg_seul.chiffre1.Text = chiffre1d
                        pg_seul.chiffre2.Text = chiffre2g
                    End If
                    pg_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        pg_seul.chiffre1.Text = chiffre2g
                        pg_seul.chiffre2.Text = chiffre1d
                    Else
                        pg_seul.chiffre1.Text = chiffre1d
                        pg_seul.chiffre2.Text = chiffre2g
                    End If
                    pg_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        pg_seul.chiffre1.Text = chiffre2g
                        pg_seul.chiffre2.Text = chiffre1d
                    Else
                        pg_seul.chiffre1.Text = chiffre1d
                        pg_seul.chiffre2.Text = chiffre2g
                    End If
                    pg_seul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        pg_seul.chiffre3.Text = chiffre3d
                        pg_seul.chiffre4.Text = chiffre1g
                        pg_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            pg_seul.chiffre3.Text = chiffre3d
                            pg_seul.chiffre4.Text = chiffre1g
                        Else
                            pg_seul.chiffre3.Text = chiffre1g
                            pg_seul.chiffre4.Text = chiffre3d
                        End If
                        pg_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            pg_seul.chiffre3.Text = chiffre3d
                            pg_seul.chiffre4.Text = chiffre1g
                        Else
                            pg_seul.chiffre3.Text = chiffre1g
                            pg_seul.chiffre4.Text = chiffre3d
                        End If
                        pg_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            pg_seul.chiffre3.Text = chiffre3d
                            pg_seul.chiffre4.Text = chiffre1g
                        Else
                            pg_seul.chiffre3.Text = chiffre1g
                            pg_seul.chiffre4.Text = chiffre3d
                        End If
                        pg_seul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        pg_seul.chiffre5.Text = chiffre4b
                        pg_seul.chiffre6.Text = chiffre1h
                        pg_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            pg_seul.chiffre5.Text = chiffre4b
                            pg_seul.chiffre6.Text = chiffre1h
                        Else
                            pg_seul.chiffre5.Text = chiffre1h
                            pg_seul.chiffre6.Text = chiffre4b
                        End If
                        pg_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            pg_seul.chiffre5.Text = chiffre4b
                            pg_seul.chiffre6.Text = chiffre1h
                        Else
                            pg_seul.chiffre5.Text = chiffre1h
                            pg_seul.chiffre6.Text = chiffre4b
                        End If
                        pg_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            pg_seul.chiffre5.Text = chiffre4b
                            pg_seul.chiffre6.Text = chiffre1h
                        Else
                            pg_seul.chiffre5.Text = chiffre1h
                            pg_seul.chiffre6.Text = chiffre4b
                        End If
                        pg_seul.signe3.Text = ":"
                    End If
                End If

                ' These are the same blanking rules as for the first way, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    pg_seul.chiffre3.Text = "/"
                    pg_seul.chiffre4.Text = "/"
                    pg_seul.resultat2.Text = "/"
                    pg_seul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    pg_seul.chiffre5.Text = "/"
                    pg_seul.chiffre6.Text = "/"
                    pg_seul.resultat3.Text = "/"
                    pg_seul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    pg_seul.total.Text = "/"
                    pg_seul.total.Enabled = False
                End If

                ' The multiplier labels are shown only for rows that this way actually found.
                If chiffremultiple = 1 Then
                    pg_seul.m1.Text = nombrechiffre & " x"
                    pg_seul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        pg_seul.m3.Text = nombrechiffre & " x"
                        pg_seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        pg_seul.m5.Text = nombrechiffre & " x"
                        pg_seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '----------------------------------------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------------------------------------
        '------------------------------------------on vérifie pour savoir quelle colonne on a dropper au centre de piece pour les criteres milieu---------------


        If trg1 = 0 And trg2 = 0 Then
            ' This is the third way, tried only when neither side gave an anchor. The anchor is a
            ' placed odd piece directly above, read with suffix b and codes 2 or 4. Its number, in
            ' chiffre2b, is paired with chiffre1h.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' The piece should sit 53 px below the candidate. Example: a
                                ' candidate at Top 100 and a drop at Top 160 give 160 - 100 - 53 =
                                ' 7, which is within range. The piece snaps to Top 153 at the
                                ' candidate's Left.
                                If triangle26_2.Top - ctrl.Top - 53 <= 10 And triangle26_2.Top - ctrl.Top - 53 >= -10 And triangle26_2.Left - ctrl.Left <= 10 And triangle26_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle26_2.Top = ctrl.Top + 53
                                        triangle26_2.Left = ctrl.Left
                                        triangle26_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour on the left sits exactly 30 px lower in Left. It is read with suffix d
            ' into chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle26_2.Left - 30 = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour on the right sits exactly 30 px higher in Left. It is read with suffix
            ' g into chiffre4g and sets trh3. So in this way, row 3 is filled from a side
            ' neighbour, not from one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle26_2.Left + 30 = ctrl3.Left And triangle26_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the occupancy rejection again, for the spot below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And ctrl4.Name <> "triangle26_2" Then
                                    triangle26_2.Enabled = True
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left
                                    triangle26_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows for the third way are: chiffre2b with chiffre1h, then chiffre3d with
            ' chiffre1g, then chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim pg_seul As New calculseul

                pg_seul.Show()

                If operation = 1 Then
                    pg_seul.chiffre1.Text = chiffre2b
                    pg_seul.chiffre2.Text = chiffre1h
                    pg_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        pg_seul.chiffre1.Text = chiffre2b
                        pg_seul.chiffre2.Text = chiffre1h
                    Else
                        pg_seul.chiffre1.Text = chiffre1h
                        pg_seul.chiffre2.Text = chiffre2b
                    End If
                    pg_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        pg_seul.chiffre1.Text = chiffre2b
                        pg_seul.chiffre2.Text = chiffre1h
                    Else
                        pg_seul.chiffre1.Text = chiffre1h
                        pg_seul.chiffre2.Text = chiffre2b
                    End If
                    pg_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        pg_seul.chiffre1.Text = chiffre2b
                        pg_seul.chiffre2.Text = chiffre1h
                    Else
                        pg_seul.chiffre1.Text = chiffre1h
                        pg_seul.chiffre2.Text = chiffre2b
                    End If
                    pg_seul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        pg_seul.chiffre3.Text = chiffre3d
                        pg_seul.chiffre4.Text = chiffre1g
                        pg_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            pg_seul.chiffre3.Text = chiffre3d
                            pg_seul.chiffre4.Text = chiffre1g
                        Else
                            pg_seul.chiffre3.Text = chiffre1g
                            pg_seul.chiffre4.Text = chiffre3d
                        End If
                        pg_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            pg_seul.chiffre3.Text = chiffre3d
                            pg_seul.chiffre4.Text = chiffre1g
                        Else
                            pg_seul.chiffre3.Text = chiffre1g
                            pg_seul.chiffre4.Text = chiffre3d
                        End If
                        pg_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            pg_seul.chiffre3.Text = chiffre3d
                            pg_seul.chiffre4.Text = chiffre1g
                        Else
                            pg_seul.chiffre3.Text = chiffre1g
                            pg_seul.chiffre4.Text = chiffre3d
                        End If
                        pg_seul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        pg_seul.chiffre5.Text = chiffre4g
                        pg_seul.chiffre6.Text = chiffre1d
                        pg_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            pg_seul.chiffre5.Text = chiffre4g
                            pg_seul.chiffre6.Text = chiffre1d
                        Else
                            pg_seul.chiffre5.Text = chiffre1d
                            pg_seul.chiffre6.Text = chiffre4g
                        End If
                        pg_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            pg_seul.chiffre5.Text = chiffre4g
                            pg_seul.chiffre6.Text = chiffre1d
                        Else
                            pg_seul.chiffre5.Text = chiffre1d
                            pg_seul.chiffre6.Text = chiffre4g
                        End If
                        pg_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            pg_seul.chiffre5.Text = chiffre4g
                            pg_seul.chiffre6.Text = chiffre1d
                        Else
                            pg_seul.chiffre5.Text = chiffre1d
                            pg_seul.chiffre6.Text = chiffre4g
                        End If
                        pg_seul.signe3.Text = ":"
                    End If
                End If

                ' These are the same blanking rules, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    pg_seul.chiffre3.Text = "/"
                    pg_seul.chiffre4.Text = "/"
                    pg_seul.resultat2.Text = "/"
                    pg_seul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    pg_seul.chiffre5.Text = "/"
                    pg_seul.chiffre6.Text = "/"
                    pg_seul.resultat3.Text = "/"
                    pg_seul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    pg_seul.total.Text = "/"
                    pg_seul.total.Enabled = False
                End If

                ' The multiplier labels apply to the rows found by the third way.
                If chiffremultiple = 1 Then
                    pg_seul.m1.Text = nombrechiffre & " x"
                    pg_seul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        pg_seul.m3.Text = nombrechiffre & " x"
                        pg_seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        pg_seul.m5.Text = nombrechiffre & " x"
                        pg_seul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No way succeeded, so the piece goes back to triangle26_1's position. This covers drops
        ' at or below the socle line and drops not near any placed odd piece. Nothing has disabled
        ' the piece on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_2.Top = triangle26_1.Top
            triangle26_2.Left = triangle26_1.Left
        End If

        ' The three ways exclude one another, so at most one flag is set. The counter therefore
        ' rises by exactly one per successful drop, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
