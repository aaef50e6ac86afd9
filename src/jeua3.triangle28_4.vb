' Handles the mouse release on one draggable triangular tile in Panel1: it tries to lock the tile
' against tiles already placed and, on success, opens a calculseul window filled with number pairs
' taken from the touching sides. Three placements are tried in order: right of a placed tile, left
' of one, then below one. Each later placement runs only if the earlier ones found no anchor. For
' each placement the handler checks side colours through couleur_triangle, reads side numbers
' through chiffrage, then looks for the other neighbours and for an overlapping even-numbered
' tile. The trg, trd and trh flags and the chiffre, couleur and counter fields are form-level
' state: the handler sets couleur1 or chiffre before each helper call and reads couleur or
' chiffred, chiffreg or chiffreb after it.
Partial Public Class jeua3

    ''' <summary>
    ''' Every early rejection moves the tile back to the Top and Left of triangle28_1 and leaves
    ''' with Exit Sub, so neither a calculation window nor the counter is touched in that case.
    ''' </summary>
    Private Sub triangle28_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_4.MouseUpEvent
        ' The right button hides this tile and shows triangle28_5 in front of it. The snapping
        ' checks below do not run on triangle28_4.
        If (e.button = 2) Then
            triangle28_4.Visible = False
            triangle28_5.Visible = True
            triangle28_5.BringToFront()
            Exit Sub
        End If
        ' The left button only ends the drag here. Placement is decided below for any button but the
        ' right one.
        If (e.button = 1) Then
            ' For a button value other than 1 or 2, _mouseDown keeps whatever value it had.
            _mouseDown = False
        End If
        ' The suffixes 1, 2 and 3 belong to the right-of, left-of and below placements. Within one
        ' placement, trg marks the anchor the tile snapped to, and trd and trh mark the two
        ' further neighbours that add a second and third row to the window. They are not locals,
        ' so they must be cleared on every release before any block tests them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own side numbers: 1 on the g side, 7 on the d side and 8 on the h
        ' side. Each is paired in the window with the number on the neighbouring side that touches
        ' it; for example, a left neighbour's d number is paired with chiffre1g.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 8
        ' Placement 1 scans every odd-suffixed name from triangle1_1 to triangle61_5 (suffixes 1,
        ' 3 and 5), and for each name walks all controls of Panel1 to find the one with that name,
        ' so 183 names are looked up per scan. Odd suffixes never produce triangle28_4 itself.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only tiles already placed (disabled) count as anchors. The snap is also
                        ' allowed only while this tile's Top is above socle1.Top minus the height
                        ' of triangle1_1, so a tile released lower down is not snapped by this
                        ' scan.
                        If ctrl.Enabled = False And triangle28_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle12_3 gives "coul12_3d". couleur1 is set
                            ' before couleur_triangle is called and couleur is read after it, so
                            ' these steps must stay in this order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is plus or minus 10 pixels around the spot 30 pixels
                            ' right of the anchor at the same Top. Example: an anchor at Left 100,
                            ' Top 200 and this tile at Left 135, Top 195 give 135 - 130 = 5 and
                            ' 195 - 200 = -5, both inside, so the tile snaps to Left 130, Top 200.
                            If triangle28_4.Top - ctrl.Top <= 10 And triangle28_4.Top - ctrl.Top >= -10 And triangle28_4.Left - (ctrl.Left + 30) <= 10 And triangle28_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A couleur of 3 or 4 accepts the anchor's d side; any other value
                                ' rejects the drop at once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage gets the same "coul…d" key, and chiffred is read
                                    ' after it to become the anchor's number in the first window
                                    ' row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle28_4.Top = ctrl.Top
                                    triangle28_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the state every
                                    ' scan uses to recognise anchors. The scan keeps going, and
                                    ' from here on the comparisons use the snapped position.
                                    triangle28_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a rejected drop the tile returns to triangle28_1's
                                    ' position and nothing else in the handler runs.
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile snapped, this looks for a placed odd tile exactly 30 pixels to its right
        ' at the same Top. Exact equality is used because the tile now sits at a position derived
        ' from its anchor. The tile's d side meets that neighbour's g side, which is accepted for
        ' couleur 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, the neighbour scans do not apply the height
                            ' limit against socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle28_4.Left + 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 turns on the second window row; without such a
                                        ' neighbour that row is shown as "/" further down.
                                        trd1 = 1
                                    Else
                                        ' A neighbour with a non-matching g side undoes the snap,
                                        ' and Enabled goes back to True because the tile was
                                        ' disabled when it snapped.
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        triangle28_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This does the same for the placed tile whose Top is 53 pixels smaller (directly above)
        ' at the same Left. Its b side meets this tile's h side, is accepted for couleur 1 or 4,
        ' and its number is stored in chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The test is exact: a tile at Top 253 needs a neighbour at Top
                                ' 200 with the same Left.
                                If triangle28_4.Top - 53 = ctrl3.Top And triangle28_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        triangle28_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs over even-suffixed names (2, 4 and 6). Any placed even tile at
        ' exactly this tile's Top and Left rejects the drop. The name test excludes triangle28_4
        ' itself, which the loop produces at h = 28, i = 4 and which is disabled after a snap.
        ' This check runs whether or not the tile snapped.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                ' Re-enabling keeps this tile from counting as an anchor or
                                ' overlap target in the scans, since those scans only consider
                                ' disabled controls.
                                triangle28_4.Enabled = True
                                triangle28_4.Top = triangle28_1.Top
                                triangle28_4.Left = triangle28_1.Left
                                triangle28_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This builds the window for placement 1. A new calculseul form is shown first and its
        ' fields are filled afterwards. Each row holds one neighbour's number and the matching
        ' side number of this tile, with the sign chosen by operation.
        If trg1 = 1 Then
            Dim calculor As New calculseul
            calculor.Show()
            ' Operation 1 puts the neighbour's number first with "+"; for example, chiffre2d 3
            ' with chiffre1g 1 shows 3, 1 and "+".
            If operation = 1 Then
                calculor.chiffre1.Text = chiffre2d
                calculor.chiffre2.Text = chiffre1g
                calculor.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger value goes into chiffre1. chiffre2d 5 against chiffre1g 1
                ' gives 5 then 1, while chiffre2d 0 gives 1 then 0. Equal values take the Else
                ' order, which shows the same digits.
                If chiffre2d > chiffre1g Then
                    calculor.chiffre1.Text = chiffre2d
                    calculor.chiffre2.Text = chiffre1g
                Else
                    calculor.chiffre1.Text = chiffre1g
                    calculor.chiffre2.Text = chiffre2d
                End If
                calculor.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) is 1 or 2, because
                ' Rnd returns a value from 0 up to but not including 1, and it only decides which
                ' factor is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculor.chiffre1.Text = chiffre2d
                    calculor.chiffre2.Text = chiffre1g
                Else
                    calculor.chiffre1.Text = chiffre1g
                    calculor.chiffre2.Text = chiffre2d
                End If
                calculor.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' ":" uses the same larger-first order as "-". An operation value outside 1 to 4
                ' leaves the sign and both numbers of the row as the form had them.
                If chiffre2d > chiffre1g Then
                    calculor.chiffre1.Text = chiffre2d
                    calculor.chiffre2.Text = chiffre1g
                Else
                    calculor.chiffre1.Text = chiffre1g
                    calculor.chiffre2.Text = chiffre2d
                End If
                calculor.signe1.Text = ":"
            End If
            ' Row 2 uses the right neighbour's g number (chiffre3g) paired with chiffre1d, under
            ' the same four sign rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculor.chiffre3.Text = chiffre3g
                    calculor.chiffre4.Text = chiffre1d
                    calculor.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculor.chiffre3.Text = chiffre3g
                        calculor.chiffre4.Text = chiffre1d
                    Else
                        calculor.chiffre3.Text = chiffre1d
                        calculor.chiffre4.Text = chiffre3g
                    End If
                    calculor.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculor.chiffre3.Text = chiffre3g
                        calculor.chiffre4.Text = chiffre1d
                    Else
                        calculor.chiffre3.Text = chiffre1d
                        calculor.chiffre4.Text = chiffre3g
                    End If
                    calculor.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculor.chiffre3.Text = chiffre3g
                        calculor.chiffre4.Text = chiffre1d
                    Else
                        calculor.chiffre3.Text = chiffre1d
                        calculor.chiffre4.Text = chiffre3g
                    End If
                    calculor.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number (chiffre4b) with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculor.chiffre5.Text = chiffre4b
                    calculor.chiffre6.Text = chiffre1h
                    calculor.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculor.chiffre5.Text = chiffre4b
                        calculor.chiffre6.Text = chiffre1h
                    Else
                        calculor.chiffre5.Text = chiffre1h
                        calculor.chiffre6.Text = chiffre4b
                    End If
                    calculor.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculor.chiffre5.Text = chiffre4b
                        calculor.chiffre6.Text = chiffre1h
                    Else
                        calculor.chiffre5.Text = chiffre1h
                        calculor.chiffre6.Text = chiffre4b
                    End If
                    calculor.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculor.chiffre5.Text = chiffre4b
                        calculor.chiffre6.Text = chiffre1h
                    Else
                        calculor.chiffre5.Text = chiffre1h
                        calculor.chiffre6.Text = chiffre4b
                    End If
                    calculor.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour turns its row into "/" placeholders and disables its result box.
            ' When both are missing, the total box is disabled too, leaving only the first row to
            ' answer.
            If trd1 = 0 Then
                calculor.chiffre3.Text = "/"
                calculor.chiffre4.Text = "/"
                calculor.resultat2.Text = "/"
                calculor.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculor.chiffre5.Text = "/"
                calculor.chiffre6.Text = "/"
                calculor.resultat3.Text = "/"
                calculor.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculor.total.Text = "/"
                calculor.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" on
            ' both of its number labels; rows shown as "/" do not get it.
            If chiffremultiple = 1 Then
                calculor.m1.Text = nombrechiffre & " x"
                calculor.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculor.m3.Text = nombrechiffre & " x"
                    calculor.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculor.m5.Text = nombrechiffre & " x"
                    calculor.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Placement 2 runs only when placement 1 found no anchor. It snaps the tile to the spot 30
        ' pixels left of a placed odd tile, so the tile's d side touches the anchor's g side,
        ' which is accepted for couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and the tile at Left 78,
                                ' Top 204 give 78 - 70 = 8 and 204 - 200 = 4, so the tile snaps to
                                ' Left 70, Top 200.
                                If triangle28_4.Top - ctrl.Top <= 10 And triangle28_4.Top - ctrl.Top >= -10 And triangle28_4.Left - (ctrl.Left - 30) <= 10 And triangle28_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is read after chiffrage has run with the
                                        ' "coul…g" key, and it becomes row 1's neighbour number.
                                        chiffre2g = chiffreg
                                        triangle28_4.Top = ctrl.Top
                                        triangle28_4.Left = ctrl.Left - 30
                                        triangle28_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this placement and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here the second neighbour is 30 pixels to the left. Its d side meets this tile's g
            ' side, is accepted for couleur 3 or 4, and its number is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_4.Left - 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check matches placement 1's and writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle28_4.Top - 53 = ctrl3.Top And triangle28_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again because the tile may now sit at the position snapped to
            ' in placement 2.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                    triangle28_4.Enabled = True
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    triangle28_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In placement 2's window, row 1 pairs the anchor's g number chiffre2g with chiffre1d,
            ' and both follow the same sign rules as before.
            If trg2 = 1 Then
                Dim calculor2 As New calculseul
                calculor2.Show()
                If operation = 1 Then
                    calculor2.chiffre1.Text = chiffre2g
                    calculor2.chiffre2.Text = chiffre1d
                    calculor2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculor2.chiffre1.Text = chiffre2g
                        calculor2.chiffre2.Text = chiffre1d
                    Else
                        calculor2.chiffre1.Text = chiffre1d
                        calculor2.chiffre2.Text = chiffre2g
                    End If
                    calculor2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculor2.chiffre1.Text = chiffre2g
                        calculor2.chiffre2.Text = chiffre1d
                    Else
                        calculor2.chiffre1.Text = chiffre1d
                        calculor2.chiffre2.Text = chiffre2g
                    End If
                    calculor2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculor2.chiffre1.Text = chiffre2g
                        calculor2.chiffre2.Text = chiffre1d
                    Else
                        calculor2.chiffre1.Text = chiffre1d
                        calculor2.chiffre2.Text = chiffre2g
                    End If
                    calculor2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculor2.chiffre3.Text = chiffre3d
                        calculor2.chiffre4.Text = chiffre1g
                        calculor2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculor2.chiffre3.Text = chiffre3d
                            calculor2.chiffre4.Text = chiffre1g
                        Else
                            calculor2.chiffre3.Text = chiffre1g
                            calculor2.chiffre4.Text = chiffre3d
                        End If
                        calculor2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculor2.chiffre3.Text = chiffre3d
                            calculor2.chiffre4.Text = chiffre1g
                        Else
                            calculor2.chiffre3.Text = chiffre1g
                            calculor2.chiffre4.Text = chiffre3d
                        End If
                        calculor2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculor2.chiffre3.Text = chiffre3d
                            calculor2.chiffre4.Text = chiffre1g
                        Else
                            calculor2.chiffre3.Text = chiffre1g
                            calculor2.chiffre4.Text = chiffre3d
                        End If
                        calculor2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculor2.chiffre5.Text = chiffre4b
                        calculor2.chiffre6.Text = chiffre1h
                        calculor2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculor2.chiffre5.Text = chiffre4b
                            calculor2.chiffre6.Text = chiffre1h
                        Else
                            calculor2.chiffre5.Text = chiffre1h
                            calculor2.chiffre6.Text = chiffre4b
                        End If
                        calculor2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculor2.chiffre5.Text = chiffre4b
                            calculor2.chiffre6.Text = chiffre1h
                        Else
                            calculor2.chiffre5.Text = chiffre1h
                            calculor2.chiffre6.Text = chiffre4b
                        End If
                        calculor2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculor2.chiffre5.Text = chiffre4b
                            calculor2.chiffre6.Text = chiffre1h
                        Else
                            calculor2.chiffre5.Text = chiffre1h
                            calculor2.chiffre6.Text = chiffre4b
                        End If
                        calculor2.signe3.Text = ":"
                    End If
                End If
                ' The placeholders follow trd2 and trh2 in the same way as in placement 1's
                ' window.
                If trd2 = 0 Then
                    calculor2.chiffre3.Text = "/"
                    calculor2.chiffre4.Text = "/"
                    calculor2.resultat2.Text = "/"
                    calculor2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculor2.chiffre5.Text = "/"
                    calculor2.chiffre6.Text = "/"
                    calculor2.resultat3.Text = "/"
                    calculor2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculor2.total.Text = "/"
                    calculor2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculor2.m1.Text = nombrechiffre & " x"
                    calculor2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculor2.m3.Text = nombrechiffre & " x"
                        calculor2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculor2.m5.Text = nombrechiffre & " x"
                        calculor2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Placement 3 runs only when neither side placement found an anchor. It snaps the tile
        ' directly below a placed odd tile, with the test centred on Top = anchor Top + 53 and the
        ' same Left. Example: an anchor at Left 100, Top 200 and the tile at Left 96, Top 260 give
        ' 260 - 200 - 53 = 7 and 96 - 100 = -4, so the tile snaps to Left 100, Top 253.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle28_4.Top - ctrl.Top - 53 <= 10 And triangle28_4.Top - ctrl.Top - 53 >= -10 And triangle28_4.Left - ctrl.Left <= 10 And triangle28_4.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b side must have couleur 1 or 4; its number
                                    ' goes to chiffre2b and is paired with chiffre1h in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Adding the 53-pixel step to the anchor's Top lines the
                                        ' tile up under the anchor rather than leaving it at the
                                        ' height where it was dropped.
                                        triangle28_4.Top = ctrl.Top + 53
                                        triangle28_4.Left = ctrl.Left
                                        triangle28_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbours checked here are 30 pixels to the left, then 30 pixels to the
            ' right. No upper-neighbour check is made because the anchor is already the tile 53
            ' pixels above.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left-neighbour test is exact: with the tile at Left 100
                                    ' it needs a placed tile at Left 70 and the same Top, whose d
                                    ' side (couleur 3 or 4) goes to chiffre3d.
                                    If triangle28_4.Left - 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-neighbour test needs a placed tile at Left + 30
                                    ' and the same Top. Its g side must have couleur 2 or 4, and
                                    ' its number is stored in chiffre4g.
                                    If triangle28_4.Left + 30 = ctrl3.Left And triangle28_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs at the position snapped to in placement 3.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                    triangle28_4.Enabled = True
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    triangle28_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this window, row 3 comes from the right-hand neighbour (chiffre4g with chiffre1d)
            ' rather than from a tile above as in the other two windows.
            If trg3 = 1 Then
                Dim calculor3 As New calculseul
                calculor3.Show()
                If operation = 1 Then
                    calculor3.chiffre1.Text = chiffre2b
                    calculor3.chiffre2.Text = chiffre1h
                    calculor3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculor3.chiffre1.Text = chiffre2b
                        calculor3.chiffre2.Text = chiffre1h
                    Else
                        calculor3.chiffre1.Text = chiffre1h
                        calculor3.chiffre2.Text = chiffre2b
                    End If
                    calculor3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculor3.chiffre1.Text = chiffre2b
                        calculor3.chiffre2.Text = chiffre1h
                    Else
                        calculor3.chiffre1.Text = chiffre1h
                        calculor3.chiffre2.Text = chiffre2b
                    End If
                    calculor3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculor3.chiffre1.Text = chiffre2b
                        calculor3.chiffre2.Text = chiffre1h
                    Else
                        calculor3.chiffre1.Text = chiffre1h
                        calculor3.chiffre2.Text = chiffre2b
                    End If
                    calculor3.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculor3.chiffre3.Text = chiffre3d
                        calculor3.chiffre4.Text = chiffre1g
                        calculor3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculor3.chiffre3.Text = chiffre3d
                            calculor3.chiffre4.Text = chiffre1g
                        Else
                            calculor3.chiffre3.Text = chiffre1g
                            calculor3.chiffre4.Text = chiffre3d
                        End If
                        calculor3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculor3.chiffre3.Text = chiffre3d
                            calculor3.chiffre4.Text = chiffre1g
                        Else
                            calculor3.chiffre3.Text = chiffre1g
                            calculor3.chiffre4.Text = chiffre3d
                        End If
                        calculor3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculor3.chiffre3.Text = chiffre3d
                            calculor3.chiffre4.Text = chiffre1g
                        Else
                            calculor3.chiffre3.Text = chiffre1g
                            calculor3.chiffre4.Text = chiffre3d
                        End If
                        calculor3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculor3.chiffre5.Text = chiffre4g
                        calculor3.chiffre6.Text = chiffre1d
                        calculor3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculor3.chiffre5.Text = chiffre4g
                            calculor3.chiffre6.Text = chiffre1d
                        Else
                            calculor3.chiffre5.Text = chiffre1d
                            calculor3.chiffre6.Text = chiffre4g
                        End If
                        calculor3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculor3.chiffre5.Text = chiffre4g
                            calculor3.chiffre6.Text = chiffre1d
                        Else
                            calculor3.chiffre5.Text = chiffre1d
                            calculor3.chiffre6.Text = chiffre4g
                        End If
                        calculor3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculor3.chiffre5.Text = chiffre4g
                            calculor3.chiffre6.Text = chiffre1d
                        Else
                            calculor3.chiffre5.Text = chiffre1d
                            calculor3.chiffre6.Text = chiffre4g
                        End If
                        calculor3.signe3.Text = ":"
                    End If
                End If
                ' The placeholders follow trd3 and trh3, so here a missing right neighbour blanks
                ' row 3.
                If trd3 = 0 Then
                    calculor3.chiffre3.Text = "/"
                    calculor3.chiffre4.Text = "/"
                    calculor3.resultat2.Text = "/"
                    calculor3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculor3.chiffre5.Text = "/"
                    calculor3.chiffre6.Text = "/"
                    calculor3.resultat3.Text = "/"
                    calculor3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculor3.total.Text = "/"
                    calculor3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculor3.m1.Text = nombrechiffre & " x"
                    calculor3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculor3.m3.Text = nombrechiffre & " x"
                        calculor3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculor3.m5.Text = nombrechiffre & " x"
                        calculor3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no placement found an anchor, the tile goes back to triangle28_1's position without
        ' Exit Sub, and the counter test below then does nothing.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_4.Top = triangle28_1.Top
            triangle28_4.Left = triangle28_1.Left
        End If
        ' This counts successful placements. At most one of the three trg flags can be 1 per
        ' release, so the counter rises by exactly one and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
