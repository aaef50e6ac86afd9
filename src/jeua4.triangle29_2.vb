' Handles the mouse release of the draggable triangle29_2 on Panel1. A right click swaps it for
' triangle29_3, and any other release tries to fix it next to a triangle already placed on the
' board. Three placements are tried in order: 30 pixels to the right of a placed odd-suffixed
' triangle, 30 pixels to its left, then 53 pixels under it. The first placement that snaps sets
' trg1, trg2 or trg3, and the later placements are skipped. After a snap, the code checks the
' other two sides for touching placed triangles, compares couleur codes from couleur_triangle and
' collects edge numbers from chiffrage. It then opens a new calculseul form with one to three
' calculations and advances compteurtriangle; any refused drop puts the piece back on
' triangle29_1's coordinates.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-click swap, every Exit Sub in this handler first moves the piece back
    ''' onto triangle29_1's Top and Left. A refused drop therefore never opens a calculseul form and
    ''' never advances compteurtriangle.
    ''' </summary>
    Private Sub triangle29_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_2.MouseUpEvent
        ' One form variable per placement case. The three cases are guarded by trg1 = 0 and trg2 =
        ' 0, so at most one of these forms is created on a single release.
        Dim calculseul2 As calculseul
        Dim calculseul1 As calculseul
        Dim calculseul3 As calculseul
        ' Button values follow the VB convention: 1 is left, 2 is right. The handler returns after
        ' the swap, so the placement checks below do not run on the now hidden triangle29_2.
        If e.button = 2 Then
            triangle29_2.Visible = False
            triangle29_3.Visible = True
            triangle29_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button value besides 2 still runs the
        ' placement logic below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on each release so that a flag from an earlier drop cannot
        ' steer this one. trgN records that placement case N snapped; trdN and trhN record that
        ' case N's second and third neighbor checks matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers, 3, 3 and 7. Each one is paired in a calculation
        ' with the number the neighbor shows across the touching edge. For example, a neighbor's
        ' "d" value is always paired with chiffre1g, and a neighbor's "b" value with chiffre1h.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1h = 7
        ' Builds each name from triangle1_1 to triangle61_5 with odd suffixes only, which is 183
        ' names, and runs a full pass over Panel1.Controls for each one. The scan does not stop
        ' after a snap, so later names are tested against the piece's new, snapped position.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed triangle. The height
                        ' guard limits snapping to drops whose Top lies above socle1.Top minus one
                        ' triangle height. For example, with socle1.Top 500 and a height of 50,
                        ' the piece's Top must be below 450.
                        If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starts at character 9, just past the 8 letters of "triangle",
                            ' and takes at most 12 characters. For triangle12_3 it yields "12_3",
                            ' so the key becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before couleur_triangle() is called, and
                            ' couleur is read right after it. The key reaches the call, and the
                            ' code comes back, only through these two variables.
                            couleur_triangle()
                            ' Tolerance of 10 pixels on each axis around the spot 30 pixels right
                            ' of the placed triangle. Example: ctrl at Left 100, Top 200 and the
                            ' piece dropped at Left 125, Top 205 give differences of -5 and 5, so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle29_2.Top - ctrl.Top <= 10 And triangle29_2.Top - ctrl.Top >= -10 And triangle29_2.Left - (ctrl.Left + 30) <= 10 And triangle29_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a "d" key, only codes 1 and 4 are accepted. Code 4 is
                                ' accepted by every check in this handler, whichever side is
                                ' tested.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre carries the same key into chiffrage(), and the
                                    ' number for a "d" key is then read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets an exact position. The neighbor and occupancy
                                    ' checks below compare with "=", so they rely on this exact
                                    ' position. Disabling the piece marks it as placed in the same
                                    ' way the other placed triangles are marked.
                                    triangle29_2.Top = ctrl.Top
                                    triangle29_2.Left = ctrl.Left + 30
                                    triangle29_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A matching position with an unaccepted code refuses the drop
                                    ' at once. The remaining scans and the later placement cases
                                    ' do not run.
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Looks for a placed triangle exactly 30 pixels to the right at the same Top. Its "g" edge
        ' touches this piece's chiffre1g side. Example: the piece snapped at Left 130, Top 200
        ' matches a control at Left 160, Top 200.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle29_2.Left + 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                    ' For a "g" key, only codes 3 and 4 are accepted. An accepted
                                    ' match stores the neighbor's number for the second
                                    ' calculation row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Setting Enabled back to True undoes the disable from the
                                        ' snap, so the refused piece is not counted as placed by
                                        ' later Enabled = False tests.
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        triangle29_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Looks for a placed triangle directly above, with the same Left and a Top 53 pixels
        ' smaller. Example: the piece at Top 200 matches a control at Top 147. Its "b" value goes
        ' to the third row and is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle29_2.Top - 53 = ctrl3.Top And triangle29_2.Left = ctrl3.Left Then
                                    ' For a "b" key, only codes 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        triangle29_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' Occupancy check over the even-suffixed triangles 2, 4 and 6. That set includes
        ' triangle29_2 itself, hence the name exclusion. It runs whether or not trg1 was set, and
        ' only an exact Top and Left match refuses the drop.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle29_2" Then
                                ' The drop is refused before any form opens. Enabled is restored
                                ' so the piece is no longer treated as placed.
                                triangle29_2.Enabled = True
                                triangle29_2.Top = triangle29_1.Top
                                triangle29_2.Left = triangle29_1.Left
                                triangle29_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Row 1 always holds the neighbor's "d" number and chiffre1g. Rows 2 and 3 are filled only
        ' when trd1 and trh1 matched. The remaining rows are filled with "/" further down.
        If trg1 = 1 Then
            calculseul1 = New calculseul
            calculseul1.Show()
            ' operation selects the sign. Values other than 1 to 4 leave row 1's texts as the form
            ' created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. Example: 5 and 3 give "5 - 3", while 2
                ' and 3 give "3 - 2". Equal values take the Else branch, which shows the same
                ' numbers either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() returns a value from 0 up to, but not including, 1. Int(2 * Rnd() + 1) is
                ' therefore 1 or 2, each about half the time, and it decides which number is shown
                ' first for multiplication.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, using the same comparison as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbor's "g" number with chiffre1d, following
            ' the same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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

            ' The third row pairs the upper neighbor's "b" number with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' A missing neighbor leaves its row marked with "/" in every field. The row's result
            ' field is disabled, so only the calculations that exist remain enabled.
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

            ' The total is disabled only when both extra rows are missing, which leaves a single
            ' calculation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled number field gets a label of nombrechiffre
            ' followed by " x". The labels for rows 2 and 3 are added only for rows that exist.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " " & "x"
                calculseul1.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " " & "x"
                    calculseul1.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " " & "x"
                    calculseul1.m6.Text = nombrechiffre & " " & "x"

                End If
            End If
        End If 'fin du vrai calcul

        ' The second case runs only when the right-side snap did not happen. It places the piece
        ' 30 pixels to the left of a placed triangle, and the roles of the two sides are swapped
        ' compared with case 1.
        If trg1 = 0 Then 'debut fausse calcul droit
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel tolerance as case 1, but around ctrl.Left - 30.
                                ' Example: ctrl at Left 100, Top 200 and a drop at Left 75, Top
                                ' 195 snap the piece to Left 70, Top 200.
                                If triangle29_2.Top - ctrl.Top <= 10 And triangle29_2.Top - ctrl.Top >= -10 And triangle29_2.Left - (ctrl.Left - 30) <= 10 And triangle29_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the placed triangle's "g" edge touches the piece, so
                                    ' codes 3 and 4 are accepted. The number goes to chiffre2g.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_2.Top = ctrl.Top
                                        triangle29_2.Left = ctrl.Left - 30
                                        triangle29_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Looks for a placed triangle exactly 30 pixels to the left at the same Top. Its "d"
            ' number, accepted for codes 1 and 4, fills the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: the piece snapped at Left 70, Top 200 matches a
                                    ' control at Left 40, Top 200.
                                    If triangle29_2.Left - 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The check above the piece is the same as in case 1: Top minus 53, same Left, "b"
            ' key, codes 2 or 4. It sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle29_2.Top - 53 = ctrl3.Top And triangle29_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Same occupancy test as in case 1. It runs even when trg2 stayed 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle29_2" Then
                                    triangle29_2.Enabled = True
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    triangle29_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the left-side case. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The ordering
            ' rules are the same as in case 1.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row shows only when the left-hand neighbor matched. Otherwise it
                ' becomes "/" below.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The third row shows only when the neighbor above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Rows that were not matched are marked "/" and their results disabled, exactly as
                ' for the first form.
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


                ' The multiplier labels follow the same rule as for the first form: rows 2 and 3
                ' only when trd2 or trh2 is 1.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " " & "x"
                    calculseul2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " " & "x"
                        calculseul2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " " & "x"
                        calculseul2.m6.Text = nombrechiffre & " " & "x"

                    End If
                End If
            End If

        End If 'fin de --trg1 = 0-- et du debut de  -- trg2 = 1-- i et trg2 = 0 then


        ' The third case runs only when neither side snap happened. It places the piece 53 pixels
        ' below a placed triangle, with the same Left.
        If trg1 = 0 And trg2 = 0 Then 'deboutage du cas trg1 = 0 et trg2 = 0
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance of 10 pixels around the spot 53 pixels under ctrl.
                                ' Example: ctrl at Left 80, Top 100 and a drop at Left 85, Top 158
                                ' give 158 - 100 - 53 = 5 and 85 - 80 = 5. The piece snaps to Left
                                ' 80, Top 153.
                                If triangle29_2.Top - ctrl.Top - 53 <= 10 And triangle29_2.Top - ctrl.Top - 53 >= -10 And triangle29_2.Left - ctrl.Left <= 10 And triangle29_2.Left - ctrl.Left >= -10 Then
                                    ' The placed triangle's "b" edge touches this piece, so codes
                                    ' 2 and 4 are accepted. Its number is later paired with
                                    ' chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle29_2.Top = ctrl.Top + 53
                                        triangle29_2.Left = ctrl.Left
                                        triangle29_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Looks for a placed triangle exactly 30 pixels to the left at the same Top. Its "d"
            ' number, accepted for codes 1 or 4, fills the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_2.Left - 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Looks for a placed triangle exactly 30 pixels to the right at the same Top. Its "g"
            ' number, accepted for codes 3 or 4, is kept in chiffre4g and sets trh3, so in this
            ' case the third row holds a side neighbor.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle29_2.Left + 30 = ctrl3.Left And triangle29_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' Same occupancy test as in the other two cases. An exact overlap with a placed
            ' even-suffixed triangle refuses the drop.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle29_2" Then
                                    triangle29_2.Enabled = True
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    triangle29_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the case below. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' The second row is filled only when the left-hand neighbor matched.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The third row uses the right-hand neighbor's "g" number rather than a "b"
                ' number, paired with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' As in the other forms, each unmatched row is marked "/" with its result
                ' disabled. The total is disabled only when both extra rows are missing.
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


                ' Multiplier labels for the third form, added only for the rows that exist.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " " & "x"
                    calculseul3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " " & "x"
                        calculseul3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " " & "x"
                        calculseul3.m6.Text = nombrechiffre & " " & "x"

                    End If
                End If
            End If
        End If


        ' No case snapped, so the piece goes back to triangle29_1's position. Its Enabled state
        ' was never changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then '(fabrique une invalid triangle) !
            triangle29_2.Top = triangle29_1.Top
            triangle29_2.Left = triangle29_1.Left
        End If

        'faire avancer le compteur de triangles
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows by one for each accepted placement, and its value is shown in
            ' compteur. Refused drops return earlier or leave all three trg flags at 0, so they
            ' never reach this line.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub 'triangle29_2 MouseUp

End Class
