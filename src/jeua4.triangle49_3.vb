' Snaps the tile triangle49_3 against tiles already placed on Panel1 when the mouse is released.
' It checks that each touching side fits by colour code, then opens a calculseul window with one
' arithmetic row for each matched side. Three placements are tried in turn: to the right of a
' neighbour, to the left of one, and above one, and each later attempt runs only if every earlier
' one found nothing. Each attempt snaps within a 10-pixel window, looks for further neighbours at
' exact 30- and 53-pixel offsets, and then rejects a drop onto an occupied spot. State is shared
' through fields: the tr* flags, couleur as read after couleur_triangle, and chiffred, chiffreg or
' chiffreh as read after chiffrage.
Imports Microsoft.Win32


Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every mouse-up over the tile, whatever the button. Button 2 switches tiles; any
    ''' other button goes through the placement checks below.
    ''' </summary>
    Private Sub triangle49_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_3.MouseUpEvent

        ' On a right click this tile is hidden and triangle49_4 is shown in front in its place.
        ' The placement checks below do not run against triangle49_3.
        If e.button = 2 Then

            triangle49_3.Visible = False
            triangle49_4.Visible = True
            triangle49_4.BringToFront()
            Return

        End If

        ' Only button 1 clears _mouseDown. Other non-right buttons leave it as it is but still
        ' reach the placement code.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The placement flags are shared fields, so they are zeroed on each drop; otherwise a
        ' value left from an earlier drop could run or skip a branch. The g flags mark the first
        ' snap of each attempt, and the d and h flags mark the extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values this tile brings to the rows. chiffre1g is paired with a
        ' neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1b with a
        ' neighbour's h value in every form built below.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 1



        ' First attempt: place the tile directly to the right of a placed neighbour. Names tried
        ' run from triangle1_2 to triangle61_6 with only the even suffixes 2, 4 and 6. Panel1 is
        ' scanned in full for each name, so a name with no control simply matches nothing.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If (ctrl.Name = triangle) Then
                        ' A candidate neighbour must already be placed (disabled) and must lie
                        ' above socle1's top by more than one triangle1_1 height. Lower tiles are
                        ' never snap targets.
                        If Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 yields coul12_4d. The trailing letter picks which of
                            ' the neighbour's codes is read, here its d code.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call, so couleur1 has to be set
                            ' first. The same order holds at every couleur_triangle call in this
                            ' method.
                            couleur_triangle()

                            ' Snap test: the tile's top must be within 10 pixels of the
                            ' neighbour's top, and its left within 10 pixels of the neighbour's
                            ' left plus 30. Example: a neighbour at Top 100, Left 210 and the tile
                            ' dropped at Top 106, Left 233 give differences 6 and -7, so the test
                            ' passes.
                            If triangle49_3.Top - ctrl.Top <= 10 And triangle49_3.Top - ctrl.Top >= -10 And triangle49_3.Left - (ctrl.Left + 30) <= 10 And triangle49_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d code accepts only 1 and 4. Any other code inside the snap
                                ' window rejects the drop at once, before the rest of the scan
                                ' runs.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is set before chiffrage is called, and chiffred is
                                    ' read after it. chiffre2d keeps that value for the form's
                                    ' first row before later chiffrage calls reuse chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    Call chiffrage()
                                    chiffre2d = chiffred


                                    ' Snapping to the exact spot lets the exact-offset checks that
                                    ' follow (Left + 30, Top + 53, same Top and Left) use plain
                                    ' equality.
                                    triangle49_3.Top = ctrl.Top
                                    triangle49_3.Left = ctrl.Left + 30

                                    ' Every loop in this method treats a disabled control as a
                                    ' placed tile, and the reject paths below set Enabled back to
                                    ' True.
                                    triangle49_3.Enabled = False

                                    ' The scan goes on after a match, so a later neighbour inside
                                    ' the window snaps the tile again and overwrites chiffre2d.
                                    ' trg1 stays 1 either way.
                                    trg1 = 1

                                Else
                                    ' Reject: the tile goes back to triangle49_2's position.
                                    ' Returning here skips the counter and the fallback at the end
                                    ' of the handler.
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left


                                    Return

                                End If



                            End If



                        End If


                    End If

                Next

            Next
        Next

        ' Second neighbour for the first attempt: a placed tile exactly 30 pixels to the right on
        ' the same row. Exact equality works because the tile was just snapped to the neighbour's
        ' coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then
                            If Not (ctrl2.Enabled) Then
                                ' The g code is the one read for a neighbour sitting on this
                                ' tile's right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                If triangle49_3.Left + 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then

                                    ' A g code accepts 1 to 4. A different code unplaces the tile
                                    ' again: it is moved back and re-enabled, undoing the disabled
                                    ' state set when it snapped.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()
                                        ' chiffre3g feeds the form's second row, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        triangle49_3.Enabled = True
                                        Return
                                    End If

                                End If

                            End If


                        End If

                    Next
                Next
            Next

        End If

        ' Third neighbour: a placed tile exactly 53 pixels lower at the same left, read through
        ' its h code. 53 is the vertical step used by every above/below check in this method.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then

                            If Not (ctrl3.Enabled) Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                If triangle49_3.Top + 53 = ctrl3.Top And triangle49_3.Left = ctrl3.Left Then

                                    ' Only codes 3 and 4 fit an h code, while a d code takes 1 and
                                    ' 4 and a g code takes 1 to 4. Code 4 is therefore the one
                                    ' value every side accepts.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        Call chiffrage()
                                        chiffre4h = chiffreh

                                        ' chiffre4h feeds the form's third row, paired with
                                        ' chiffre1b.
                                        trh1 = 1

                                    Else

                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        triangle49_3.Enabled = True
                                        Return
                                    End If

                                End If

                            End If


                        End If

                    Next

                Next
            Next
        End If

        ' Occupancy check: the tile must not sit exactly on any placed tile with an odd suffix 1,
        ' 3 or 5. triangle49_3 is itself in that range and is disabled once snapped, so its own
        ' name is excluded; otherwise it would always reject itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If (ctrl4.Name = triangle4) Then

                        If Not (ctrl4.Enabled) Then

                            ' Both Top and Left must match exactly, so a tile that only partly
                            ' overlaps is not caught by this test.
                            If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then

                                triangle49_3.Enabled = True

                                triangle49_3.Top = triangle49_2.Top
                                triangle49_3.Left = triangle49_2.Left
                                triangle49_3.Enabled = True

                                Return

                            End If
                        End If


                    End If


                Next
            Next
        Next


        ' A calculseul window opens only when the first attempt snapped. Show is not modal, so the
        ' handler carries on and returns while the window stays open, and each successful drop
        ' opens a new window.
        If trg1 = 1 Then

            Dim nombresaisie As New calculseul()
            nombresaisie.Show()


            ' operation picks the sign for every row: 1 is +, 2 is -, 3 is x and 4 is :. Any other
            ' value sets no operands and no sign in this block, but the '/' fills further down
            ' still run.
            If operation = 1 Then
                nombresaisie.chiffre1.Text = chiffre2d
                nombresaisie.chiffre2.Text = chiffre1g
                nombresaisie.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the expected difference is not
                ' negative. With chiffre2d 3 and chiffre1g 8 the row reads 8 - 3. Equal values
                ' take the Else branch, which gives the same row.
                If chiffre2d > chiffre1g Then
                    nombresaisie.chiffre1.Text = chiffre2d
                    nombresaisie.chiffre2.Text = chiffre1g
                Else
                    nombresaisie.chiffre1.Text = chiffre1g
                    nombresaisie.chiffre2.Text = chiffre2d
                End If

                nombresaisie.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd lies in [0, 2), Int gives 0 or 1, and
                ' mul ends up 1 or 2 with about equal chance. It only swaps the operand order,
                ' since the product is the same either way.
                mul = CInt(Int((2 * Rnd()) + 1))

                If mul = 1 Then
                    nombresaisie.chiffre1.Text = chiffre2d
                    nombresaisie.chiffre2.Text = chiffre1g
                Else
                    nombresaisie.chiffre1.Text = chiffre1g
                    nombresaisie.chiffre2.Text = chiffre2d
                End If

                nombresaisie.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    nombresaisie.chiffre1.Text = chiffre2d
                    nombresaisie.chiffre2.Text = chiffre1g
                Else
                    nombresaisie.chiffre1.Text = chiffre1g
                    nombresaisie.chiffre2.Text = chiffre2d
                End If

                ' Division uses the same larger-first order as subtraction.
                nombresaisie.signe1.Text = ":"
            End If

            ' Row two is filled only when the neighbour on the right was found. Its layout repeats
            ' row one, using chiffre3g and chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then

                    nombresaisie.chiffre3.Text = chiffre3g
                    nombresaisie.chiffre4.Text = chiffre1d
                    nombresaisie.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        nombresaisie.chiffre3.Text = chiffre3g
                        nombresaisie.chiffre4.Text = chiffre1d
                    Else
                        nombresaisie.chiffre3.Text = chiffre1d
                        nombresaisie.chiffre4.Text = chiffre3g
                    End If

                    nombresaisie.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        nombresaisie.chiffre3.Text = chiffre3g
                        nombresaisie.chiffre4.Text = chiffre1d
                    Else
                        nombresaisie.chiffre3.Text = chiffre1d
                        nombresaisie.chiffre4.Text = chiffre3g
                    End If

                    nombresaisie.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        nombresaisie.chiffre3.Text = chiffre3g
                        nombresaisie.chiffre4.Text = chiffre1d
                    Else
                        nombresaisie.chiffre3.Text = chiffre1d
                        nombresaisie.chiffre4.Text = chiffre3g
                    End If

                    nombresaisie.signe2.Text = ":"

                End If

            End If

            ' Row three, for the neighbour below, pairs chiffre4h with chiffre1b by the same
            ' rules.
            If trh1 = 1 Then

                If operation = 1 Then

                    nombresaisie.chiffre5.Text = chiffre4h
                    nombresaisie.chiffre6.Text = chiffre1b
                    nombresaisie.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        nombresaisie.chiffre5.Text = chiffre4h
                        nombresaisie.chiffre6.Text = chiffre1b
                    Else
                        nombresaisie.chiffre5.Text = chiffre1b
                        nombresaisie.chiffre6.Text = chiffre4h
                    End If

                    nombresaisie.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        nombresaisie.chiffre5.Text = chiffre4h
                        nombresaisie.chiffre6.Text = chiffre1b

                    Else
                        nombresaisie.chiffre5.Text = chiffre1b
                        nombresaisie.chiffre6.Text = chiffre4h

                    End If

                    nombresaisie.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        nombresaisie.chiffre5.Text = chiffre4h
                        nombresaisie.chiffre6.Text = chiffre1b
                    Else
                        nombresaisie.chiffre5.Text = chiffre1b
                        nombresaisie.chiffre6.Text = chiffre4h
                    End If

                    nombresaisie.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows '/' in its operands and answer box, and resultat2 is
            ' disabled.
            If trd1 = 0 Then
                nombresaisie.chiffre3.Text = "/"
                nombresaisie.chiffre4.Text = "/"
                nombresaisie.resultat2.Text = "/"
                nombresaisie.resultat2.Enabled = False

            End If

            ' The third row is blanked and resultat3 disabled in the same way when there is no
            ' neighbour below.
            If trh1 = 0 Then
                nombresaisie.chiffre5.Text = "/"
                nombresaisie.chiffre6.Text = "/"
                nombresaisie.resultat3.Text = "/"
                nombresaisie.resultat3.Enabled = False
            End If

            ' When only the first row is in use, the total box is disabled too. If either extra
            ' row exists, total stays active.
            If trd1 = 0 And trh1 = 0 Then

                nombresaisie.total.Text = "/"
                nombresaisie.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x" in
            ' its m labels. Rows showing '/' are left unchanged.
            If chiffremultiple = 1 Then

                nombresaisie.m1.Text = nombrechiffre & " x"
                nombresaisie.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    nombresaisie.m3.Text = nombrechiffre & " x"
                    nombresaisie.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    nombresaisie.m5.Text = nombrechiffre & " x"
                    nombresaisie.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Second attempt, run only when the first found no neighbour in range: place the tile
        ' directly to the left of a neighbour, so the tile's left is 30 pixels less than the
        ' neighbour's.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then
                            If Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the neighbour sits on the tile's right, so its g code is
                                ' read.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' This is the same ±10 window as before, now centred on the
                                ' neighbour's left minus 30. Example: a neighbour at Left 210 and
                                ' the tile dropped at Left 185 give 185 - 180 = 5, which is inside
                                ' the window.
                                If triangle49_3.Top - ctrl.Top <= 10 And triangle49_3.Top - ctrl.Top >= -10 And triangle49_3.Left - (ctrl.Left - 30) <= 10 And triangle49_3.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()


                                        ' chiffre2g feeds the first row of this attempt's form,
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg


                                        triangle49_3.Top = ctrl.Top
                                        ' Snap to exactly 30 pixels left of the neighbour.
                                        triangle49_3.Left = ctrl.Left - 30

                                        triangle49_3.Enabled = False

                                        trg2 = 1
                                        ' gauche is set here and is not read anywhere in this
                                        ' method.
                                        gauche = 1

                                    Else

                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left

                                        Return

                                    End If

                                End If

                            End If


                        End If

                    Next

                Next
            Next

            ' The other side of the tile: a placed neighbour exactly 30 pixels to the left on the
            ' same row, read through its d code, which again accepts only 1 and 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If Not (ctrl2.Enabled) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle49_3.Left - 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            ' chiffre3d feeds row two of this attempt's form,
                                            ' paired with chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If


                            End If

                        Next
                    Next
                Next

            End If

            ' The neighbour below is checked exactly as in the first attempt, and its value is
            ' again stored in chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If Not (ctrl3.Enabled) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle49_3.Top + 53 = ctrl3.Top And triangle49_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' The same occupancy check runs after this attempt's snap; it excludes the tile's own
            ' name for the same reason.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If Not (ctrl4.Enabled) Then

                                If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then

                                    triangle49_3.Enabled = True

                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    triangle49_3.Enabled = True

                                    Return

                                End If
                            End If

                        End If

                    Next
                Next
            Next

            ' Form for the second attempt: row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b. The ordering
            ' rules for -, x and : match the first form.
            If trg2 = 1 Then

                Dim nombresaisie2 As New calculseul()
                nombresaisie2.Show()

                If operation = 1 Then
                    nombresaisie2.chiffre1.Text = chiffre2g
                    nombresaisie2.chiffre2.Text = chiffre1d
                    nombresaisie2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nombresaisie2.chiffre1.Text = chiffre2g
                        nombresaisie2.chiffre2.Text = chiffre1d
                    Else
                        nombresaisie2.chiffre1.Text = chiffre1d
                        nombresaisie2.chiffre2.Text = chiffre2g
                    End If

                    nombresaisie2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        nombresaisie2.chiffre1.Text = chiffre2g
                        nombresaisie2.chiffre2.Text = chiffre1d
                    Else
                        nombresaisie2.chiffre1.Text = chiffre1d
                        nombresaisie2.chiffre2.Text = chiffre2g
                    End If

                    nombresaisie2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nombresaisie2.chiffre1.Text = chiffre2g
                        nombresaisie2.chiffre2.Text = chiffre1d
                    Else
                        nombresaisie2.chiffre1.Text = chiffre1d
                        nombresaisie2.chiffre2.Text = chiffre2g
                    End If

                    nombresaisie2.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        nombresaisie2.chiffre3.Text = chiffre3d
                        nombresaisie2.chiffre4.Text = chiffre1g
                        nombresaisie2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            nombresaisie2.chiffre3.Text = chiffre3d
                            nombresaisie2.chiffre4.Text = chiffre1g
                        Else
                            nombresaisie2.chiffre3.Text = chiffre1g
                            nombresaisie2.chiffre4.Text = chiffre3d
                        End If

                        nombresaisie2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            nombresaisie2.chiffre3.Text = chiffre3d
                            nombresaisie2.chiffre4.Text = chiffre1g
                        Else
                            nombresaisie2.chiffre3.Text = chiffre1g
                            nombresaisie2.chiffre4.Text = chiffre3d
                        End If

                        nombresaisie2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            nombresaisie2.chiffre3.Text = chiffre3d
                            nombresaisie2.chiffre4.Text = chiffre1g
                        Else
                            nombresaisie2.chiffre3.Text = chiffre1g
                            nombresaisie2.chiffre4.Text = chiffre3d
                        End If

                        nombresaisie2.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then

                        nombresaisie2.chiffre5.Text = chiffre4h
                        nombresaisie2.chiffre6.Text = chiffre1b
                        nombresaisie2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            nombresaisie2.chiffre5.Text = chiffre4h
                            nombresaisie2.chiffre6.Text = chiffre1b
                        Else
                            nombresaisie2.chiffre5.Text = chiffre1b
                            nombresaisie2.chiffre6.Text = chiffre4h
                        End If

                        nombresaisie2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            nombresaisie2.chiffre5.Text = chiffre4h
                            nombresaisie2.chiffre6.Text = chiffre1b

                        Else
                            nombresaisie2.chiffre5.Text = chiffre1b
                            nombresaisie2.chiffre6.Text = chiffre4h

                        End If

                        nombresaisie2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            nombresaisie2.chiffre5.Text = chiffre4h
                            nombresaisie2.chiffre6.Text = chiffre1b
                        Else
                            nombresaisie2.chiffre5.Text = chiffre1b
                            nombresaisie2.chiffre6.Text = chiffre4h
                        End If

                        nombresaisie2.signe3.Text = ":"

                    End If

                End If

                ' Unused rows, and the total when both extra rows are missing, are blanked and
                ' disabled as in the first form.
                If trd2 = 0 Then
                    nombresaisie2.chiffre3.Text = "/"
                    nombresaisie2.chiffre4.Text = "/"
                    nombresaisie2.resultat2.Text = "/"
                    nombresaisie2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    nombresaisie2.chiffre5.Text = "/"
                    nombresaisie2.chiffre6.Text = "/"
                    nombresaisie2.resultat3.Text = "/"
                    nombresaisie2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    nombresaisie2.total.Text = "/"
                    nombresaisie2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    nombresaisie2.m1.Text = nombrechiffre & " x"
                    nombresaisie2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        nombresaisie2.m3.Text = nombrechiffre & " x"
                        nombresaisie2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        nombresaisie2.m5.Text = nombrechiffre & " x"
                        nombresaisie2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Third attempt, run only when neither side attempt snapped: place the tile 53 pixels
        ' above a neighbour in the same column, reading that neighbour's h code.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then
                            If Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The +53 shifts the window, so the test passes when the tile's
                                ' top is within 10 pixels of the neighbour's top minus 53.
                                ' Example: a neighbour at Top 200 and the tile dropped at Top 150
                                ' give 150 - 200 + 53 = 3, and a left difference of 4 passes too.
                                If triangle49_3.Top - ctrl.Top + 53 <= 10 And triangle49_3.Top - ctrl.Top + 53 >= -10 And triangle49_3.Left - ctrl.Left <= 10 And triangle49_3.Left - ctrl.Left >= -10 Then


                                    ' Only codes 3 and 4 fit, the same h rule used for the
                                    ' neighbour below in the other attempts.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        Call chiffrage()


                                        ' chiffre2h feeds row one of this attempt's form, paired
                                        ' with chiffre1b.
                                        chiffre2h = chiffreh


                                        ' Snap so the tile's top sits exactly 53 pixels above the
                                        ' neighbour, in the same column.
                                        triangle49_3.Top = ctrl.Top - 53
                                        triangle49_3.Left = ctrl.Left

                                        triangle49_3.Enabled = False

                                        trg3 = 1


                                    Else


                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left

                                        Return

                                    End If

                                End If

                            End If


                        End If

                    Next

                Next
            Next

            ' Side neighbours for the third attempt, checked from the tile's snapped spot: first a
            ' tile exactly 30 pixels to the left, read through its d code.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If Not (ctrl2.Enabled) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle49_3.Left - 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If


                            End If

                        Next
                    Next
                Next

            End If

            ' Then a tile exactly 30 pixels to the right, read through its g code, which accepts
            ' codes 1 to 4.
            If trg3 = 1 Then


                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If Not (ctrl3.Enabled) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle49_3.Left + 30 = ctrl3.Left And triangle49_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()
                                            ' The right-hand neighbour's value is stored in
                                            ' chiffre3g.
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Return
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' The same occupancy check runs again, now after the snap above a neighbour.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If Not (ctrl4.Enabled) Then

                                If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then

                                    triangle49_3.Enabled = True

                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    triangle49_3.Enabled = True

                                    Return

                                End If
                            End If


                        End If

                    Next
                Next
            Next

            ' Form for the third attempt: row one pairs chiffre2h with chiffre1b, and row two
            ' pairs chiffre3d with chiffre1g, using the same sign and ordering rules as the other
            ' forms.
            If trg3 = 1 Then

                Dim nombresaisie3 As New calculseul()
                nombresaisie3.Show()


                If operation = 1 Then
                    nombresaisie3.chiffre1.Text = chiffre2h
                    nombresaisie3.chiffre2.Text = chiffre1b
                    nombresaisie3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        nombresaisie3.chiffre1.Text = chiffre2h
                        nombresaisie3.chiffre2.Text = chiffre1b
                    Else
                        nombresaisie3.chiffre1.Text = chiffre1b
                        nombresaisie3.chiffre2.Text = chiffre2h
                    End If

                    nombresaisie3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        nombresaisie3.chiffre1.Text = chiffre2h
                        nombresaisie3.chiffre2.Text = chiffre1b
                    Else
                        nombresaisie3.chiffre1.Text = chiffre1b
                        nombresaisie3.chiffre2.Text = chiffre2h
                    End If

                    nombresaisie3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nombresaisie3.chiffre1.Text = chiffre2h
                        nombresaisie3.chiffre2.Text = chiffre1b
                    Else
                        nombresaisie3.chiffre1.Text = chiffre1b
                        nombresaisie3.chiffre2.Text = chiffre2h
                    End If

                    nombresaisie3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        nombresaisie3.chiffre3.Text = chiffre3d
                        nombresaisie3.chiffre4.Text = chiffre1g
                        nombresaisie3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            nombresaisie3.chiffre3.Text = chiffre3d
                            nombresaisie3.chiffre4.Text = chiffre1g
                        Else
                            nombresaisie3.chiffre3.Text = chiffre1g
                            nombresaisie3.chiffre4.Text = chiffre3d
                        End If

                        nombresaisie3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            nombresaisie3.chiffre3.Text = chiffre3d
                            nombresaisie3.chiffre4.Text = chiffre1g
                        Else
                            nombresaisie3.chiffre3.Text = chiffre1g
                            nombresaisie3.chiffre4.Text = chiffre3d
                        End If

                        nombresaisie3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            nombresaisie3.chiffre3.Text = chiffre3d
                            nombresaisie3.chiffre4.Text = chiffre1g
                        Else
                            nombresaisie3.chiffre3.Text = chiffre1g
                            nombresaisie3.chiffre4.Text = chiffre3d
                        End If

                        nombresaisie3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        nombresaisie3.chiffre5.Text = chiffre4h
                        nombresaisie3.chiffre6.Text = chiffre1b
                        nombresaisie3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            nombresaisie3.chiffre5.Text = chiffre4h
                            nombresaisie3.chiffre6.Text = chiffre1b
                        Else
                            nombresaisie3.chiffre5.Text = chiffre1b
                            nombresaisie3.chiffre6.Text = chiffre4h
                        End If

                        nombresaisie3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            nombresaisie3.chiffre5.Text = chiffre4h
                            nombresaisie3.chiffre6.Text = chiffre1b

                        Else
                            nombresaisie3.chiffre5.Text = chiffre1b
                            nombresaisie3.chiffre6.Text = chiffre4h

                        End If

                        nombresaisie3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            nombresaisie3.chiffre5.Text = chiffre4h
                            nombresaisie3.chiffre6.Text = chiffre1b
                        Else
                            nombresaisie3.chiffre5.Text = chiffre1b
                            nombresaisie3.chiffre6.Text = chiffre4h
                        End If

                        nombresaisie3.signe3.Text = ":"

                    End If

                End If

                ' Row two is blanked and its answer box disabled when trd3 is still 0.
                If trd3 = 0 Then
                    nombresaisie3.chiffre3.Text = "/"
                    nombresaisie3.chiffre4.Text = "/"
                    nombresaisie3.resultat2.Text = "/"
                    nombresaisie3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    nombresaisie3.chiffre5.Text = "/"
                    nombresaisie3.chiffre6.Text = "/"
                    nombresaisie3.resultat3.Text = "/"
                    nombresaisie3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    nombresaisie3.total.Text = "/"
                    nombresaisie3.total.Enabled = False
                End If

                ' The m labels get nombrechiffre and " x" only for rows in use, as in the other
                ' forms.
                If chiffremultiple = 1 Then

                    nombresaisie3.m1.Text = nombrechiffre & " x"
                    nombresaisie3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        nombresaisie3.m3.Text = nombrechiffre & " x"
                        nombresaisie3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        nombresaisie3.m5.Text = nombrechiffre & " x"
                        nombresaisie3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' The counter goes up only after a successful placement. Every early Return path leaves
        ' before this point, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No attempt snapped: the tile never came within 10 pixels of a fitting spot, so it goes
        ' back to triangle49_2's position. Enabled is not touched because no attempt disabled the
        ' tile on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle49_3.Top = triangle49_2.Top
            triangle49_3.Left = triangle49_2.Left


        End If

    End Sub


End Class
