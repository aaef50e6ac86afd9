' Handles the release of the triangle18_2 piece on Panel1. It tries to snap the piece beside an
' already placed triangle, checks that the touching edges have accepted couleur values, and opens
' a calculseul window with one arithmetic row for each touching edge. Placed pieces are recognised
' by Enabled = False, so a snap disables this piece and every rejection returns it to
' triangle18_1's position. Three anchors are tried in a fixed order (anchor to the left, to the
' right, then above), and each later attempt runs only if the earlier ones found nothing. Edge
' data goes through couleur_triangle and chiffrage, which take a name in couleur1 or chiffre;
' couleur, chiffred, chiffreg or chiffreb are read right after each call.
Imports System.IO.Ports


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ends in one of three ways. A rejection returns the piece to triangle18_1's position with an
    ''' early Exit Sub. If no anchor is found, the same return happens at the bottom. A successful
    ''' placement opens a window and increments compteurtriangle. Rejections after a snap also set
    ''' Enabled back to True, so the piece stops counting as placed for the Enabled = False tests
    ''' the scans use.
    ''' </summary>
    Private Sub triangle18_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_2.MouseUpEvent
        ' The right button swaps in triangle18_3 and brings it to the front. The placement checks
        ' below do not run on triangle18_2.
        If e.button = 2 Then
            Me.triangle18_2.Visible = False
            Me.triangle18_3.Visible = True
            Me.triangle18_3.BringToFront()
            Exit Sub
        End If

        ' Any button other than 2 reaches the placement code, but only button 1 clears _mouseDown,
        ' so a release of another button leaves it unchanged.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' One trg/trd/trh triple per attempt: trg marks that the attempt found an anchor, and trd
        ' and trh mark the two further neighbours. All nine are zeroed on every release because
        ' the blocks below test them to choose which attempt runs and which rows get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece's own three edges; every row pairs one of them with a
        ' neighbour's value. chiffre1g always pairs with a neighbour on the left, chiffre1d with
        ' one on the right, and chiffre1h with one above.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 3
        ' First attempt: look for a placed triangle to the left. Only odd suffixes 1, 3 and 5 are
        ' scanned, up to triangle61_5, which also keeps triangle18_2 (an even suffix) from
        ' matching itself.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Mid from position 9 drops the eight-letter "triangle" prefix; for "triangle12_3"
                ' it yields "12_3", so couleur1 becomes "coul12_3d".
                triangle = "triangle" & a & "_" & b

                ' Every generated name is compared with every control in Panel1, so names with no
                ' matching control are simply skipped and the loop bounds need not match the
                ' triangles that exist.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed triangles count as anchors, and only if the piece was
                        ' released with its Top above socle1.Top minus triangle1_1's height; for
                        ' example, with socle1.Top 500 and a height of 50, the Top must be under
                        ' 450.
                        If ctrl.Enabled = False And triangle18_2.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call because couleur is read
                            ' afterwards; the lookup runs for every placed triangle, near or not.
                            couleur_triangle()
                            ' A ±10 pixel window around the spot 30 pixels right of the anchor.
                            ' For an anchor at Left 200, Top 100, a release at Left 236, Top 95
                            ' gives 236 − 230 = 6 and 95 − 100 = −5, both inside, so the piece
                            ' moves to Left 230, Top 100.
                            If triangle18_2.Top - ctrl.Top <= 10 And triangle18_2.Top - ctrl.Top >= -10 And triangle18_2.Left - (ctrl.Left + 30) <= 10 And triangle18_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must have couleur 1 or 4. Any other value
                                ' rejects the drop at once, and the other two attempts are not
                                ' tried.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The anchor's value is kept in chiffre2d for row 1, where it
                                    ' is paired with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the anchor's exact coordinates is what lets the
                                    ' neighbour and occupied-spot checks below use exact equality
                                    ' instead of a tolerance.
                                    triangle18_2.Top = ctrl.Top
                                    triangle18_2.Left = ctrl.Left + 30
                                    triangle18_2.Enabled = False
                                    ' The scan does not stop here; the remaining triangles are
                                    ' still tested against the snapped position, and a later match
                                    ' would snap again and replace chiffre2d.
                                    trg1 = 1
                                Else
                                    ' Returns the piece to triangle18_1's position without
                                    ' touching Enabled, unlike the rejections that follow a snap.
                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second check, only after a snap: a placed triangle whose Left is exactly 30 more than
        ' the piece's, at the same Top, is a right-hand neighbour. Its g edge must have couleur 3
        ' or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle18_2.Left + 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for row 2, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' A mismatching neighbour undoes the snap. The position is
                                        ' restored and Enabled goes back to True, so no window
                                        ' opens and compteurtriangle stays unchanged.
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        triangle18_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check: a placed triangle exactly 53 pixels higher at the same Left is a neighbour
        ' above. Its b edge needs couleur 2 or 4 and fills row 3 through chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With the piece at Top 153, Left 230, a placed triangle at Top
                                ' 100, Left 230 matches.
                                If triangle18_2.Top - 53 = ctrl3.Top And triangle18_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        triangle18_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Runs whether or not an anchor was found. A placed even-suffixed triangle (2, 4 or 6) at
        ' exactly the piece's position means the spot is taken, so the piece goes back and the
        ' method ends before any window or count. The name test stops the piece, which is now
        ' disabled itself, from matching its own spot.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And ctrl4.Name <> "triangle18_2" Then
                                triangle18_2.Enabled = True
                                triangle18_2.Top = triangle18_1.Top
                                triangle18_2.Left = triangle18_1.Left
                                triangle18_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is built for each successful placement, and its reference stays
        ' local to this block. Rows 1 to 3 use chiffre1/chiffre2 with signe1, chiffre3/chiffre4
        ' with signe2, and chiffre5/chiffre6 with signe3.
        If trg1 = 1 Then
            Dim calculs1 As calculseul
            calculs1 = New calculseul

            calculs1.Show()
            ' operation picks the sign for every row of the window; for values outside 1 to 4, no
            ' operand or sign texts are set here.
            If operation = 1 Then
                calculs1.chiffre1.Text = chiffre2d
                calculs1.chiffre2.Text = chiffre1g
                calculs1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d 4 and chiffre1g 9 the
                ' row reads 9 − 4; with equal values the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, and the two
                ' results swap the operand order at random. Randomize reseeds from the system
                ' timer before each draw.
                Randomize()
                mul = (Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, shown with ":".
                If chiffre2d > chiffre1g Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = ":"


            End If

            ' Row 2 exists only if the right-hand neighbour was found. It pairs that neighbour's
            ' chiffre3g with chiffre1d, using the same sign and ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculs1.chiffre3.Text = chiffre3g
                    calculs1.chiffre4.Text = chiffre1d
                    calculs1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g 5 and chiffre1d 9 give 9 − 5.
                    If chiffre3g > chiffre1d Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d

                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh draw per row, so each row's operand order is chosen independently.
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d

                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = ":"


                End If
            End If
            ' Row 3 pairs the neighbour above (chiffre4b) with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculs1.chiffre5.Text = chiffre4b
                    calculs1.chiffre6.Text = chiffre1h
                    calculs1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre1h is 3, so a chiffre4b of 7 gives 7 − 3, and a chiffre4b of 2 gives
                    ' 3 − 2.
                    If chiffre4b > chiffre1h Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h


                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b

                    End If
                    calculs1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h
                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b
                    End If
                    calculs1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h


                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b
                    End If
                    calculs1.signe3.Text = ":"

                End If
            End If
            ' Missing rows show "/" and have their result field disabled, so only rows with a real
            ' neighbour stay enabled.
            If trd1 = 0 Then
                calculs1.chiffre3.Text = "/"
                calculs1.chiffre4.Text = "/"
                calculs1.resultat2.Text = "/"
                calculs1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculs1.chiffre5.Text = "/"
                calculs1.chiffre6.Text = "/"
                calculs1.resultat3.Text = "/"
                calculs1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, that is, when only row 1
            ' exists.
            If trd1 = 0 And trh1 = 0 Then
                calculs1.total.Text = "/"
                calculs1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each used operand's label shows nombrechiffre followed by
            ' " x" (nombrechiffre 3 gives "3 x"); labels for missing rows are left as they are.
            If chiffremultiple = 1 Then
                calculs1.m1.Text = (nombrechiffre) & " x"
                calculs1.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    calculs1.m3.Text = (nombrechiffre) & " x"
                    calculs1.m4.Text = (nombrechiffre) & " x"

                End If
                If trh1 = 1 Then
                    calculs1.m5.Text = (nombrechiffre) & " x"
                    calculs1.m6.Text = (nombrechiffre) & " x"
                End If
            End If

        End If
        ' Second attempt, reached only when no left anchor was found: the piece snaps 30 pixels
        ' left of a placed triangle, whose g edge must have couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle18_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For an anchor at Left 200, Top 100, a release at Left 165, Top
                                ' 108 gives 165 − 170 = −5 and 8, so the piece moves to Left 170,
                                ' Top 100.
                                If triangle18_2.Top - ctrl.Top <= 10 And triangle18_2.Top - ctrl.Top >= -10 And triangle18_2.Left - (ctrl.Left - 30) <= 10 And triangle18_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor here is on the right, so its value is later
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle18_2.Top = ctrl.Top
                                        triangle18_2.Left = ctrl.Left - 30
                                        triangle18_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        ' As in the first attempt, a mismatching anchor sends the
                                        ' piece back without touching Enabled and ends the method.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The far-side neighbour is now on the left: exactly 30 pixels less at the same Top.
            ' Its d edge needs couleur 1 or 4 and feeds chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_2.Left - 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The same undo as after the first attempt's neighbour
                                            ' checks: the position is restored and Enabled goes
                                            ' back to True.
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same above-neighbour test as in the first attempt, also writing chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle18_2.Top - 53 = ctrl3.Top And triangle18_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else

                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupied-spot test as after the first attempt; it runs even when this attempt
            ' found no anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And ctrl4.Name <> "triangle18_2" Then
                                    triangle18_2.Enabled = True
                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    triangle18_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for this attempt: the anchor's chiffre2g with chiffre1d, the left neighbour's
            ' chiffre3d with chiffre1g, and the above neighbour's chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculs2 As calculseul
                calculs2 = New calculseul

                calculs2.Show()
                If operation = 1 Then
                    calculs2.chiffre1.Text = chiffre2g
                    calculs2.chiffre2.Text = chiffre1d
                    calculs2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g 12 and chiffre1d 9 give 12 − 9.
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = ":"


                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre3.Text = chiffre3d
                        calculs2.chiffre4.Text = chiffre1g
                        calculs2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' chiffre1g is 9, so any chiffre3d up to 9 takes the Else branch and puts
                        ' 9 first.
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g

                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g

                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d


                        End If
                        calculs2.signe2.Text = ":"


                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre5.Text = chiffre4b
                        calculs2.chiffre6.Text = chiffre1h
                        calculs2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' chiffre1h is 3, so a chiffre4b of 3 or less shows 3 first.
                        If chiffre4b > chiffre1h Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h


                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b

                        End If
                        calculs2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h
                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b
                        End If
                        calculs2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h


                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b
                        End If
                        calculs2.signe3.Text = ":"

                    End If
                End If
                ' Placeholders and disabled fields for missing rows, as in the first window.
                If trd2 = 0 Then
                    calculs2.chiffre3.Text = "/"
                    calculs2.chiffre4.Text = "/"
                    calculs2.resultat2.Text = "/"
                    calculs2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs2.chiffre5.Text = "/"
                    calculs2.chiffre6.Text = "/"
                    calculs2.resultat3.Text = "/"
                    calculs2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs2.total.Text = "/"
                    calculs2.total.Enabled = False

                End If
                ' The same label rule as in the first window, again applied only to rows in use.
                If chiffremultiple = 1 Then
                    calculs2.m1.Text = (nombrechiffre) & " x"
                    calculs2.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calculs2.m3.Text = (nombrechiffre) & " x"
                        calculs2.m4.Text = (nombrechiffre) & " x"

                    End If
                    If trh2 = 1 Then
                        calculs2.m5.Text = (nombrechiffre) & " x"
                        calculs2.m6.Text = (nombrechiffre) & " x"
                    End If
                End If

            End If
        End If
        ' Third attempt, reached only when neither side anchor was found: the piece snaps 53
        ' pixels below a placed triangle, whose b edge must have couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle18_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For an anchor at Top 100, Left 200, a release at Top 160, Left
                                ' 195 gives 160 − 100 − 53 = 7 and −5, so the piece moves to Top
                                ' 153, Left 200.
                                If triangle18_2.Top - ctrl.Top - 53 <= 10 And triangle18_2.Top - ctrl.Top - 53 >= -10 And (triangle18_2.Left - ctrl.Left <= 10 And triangle18_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor is above, so its value is later paired with
                                        ' chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle18_2.Top = ctrl.Top + 53
                                        triangle18_2.Left = ctrl.Left
                                        triangle18_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbour check: exactly 30 pixels less at the same Top. Its d edge needs
            ' couleur 1 or 4 and feeds chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_2.Left - 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Here row 3 comes from a right-hand neighbour, 30 pixels more at the same Top,
            ' because the anchor already takes the place above. Its g edge needs couleur 3 or 4
            ' and feeds chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_2.Left + 30 = ctrl3.Left And triangle18_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else

                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupied-spot test again; it runs even if no anchor above was found.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And ctrl4.Name <> "triangle18_2" Then
                                    triangle18_2.Enabled = True
                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    triangle18_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor above (chiffre2b) with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculs3 As calculseul
                calculs3 = New calculseul

                calculs3.Show()
                If operation = 1 Then
                    calculs3.chiffre1.Text = chiffre2b
                    calculs3.chiffre2.Text = chiffre1h

                    calculs3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre1h is 3, so a chiffre2b of 3 is not greater and the row reads 3 − 3.
                    If chiffre2b > chiffre1h Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b

                    End If
                    calculs3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b

                    End If
                    calculs3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b

                    End If
                    calculs3.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre3.Text = chiffre3d
                        calculs3.chiffre4.Text = chiffre1g

                        calculs3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d

                        End If
                        calculs3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))

                        If mul = 1 Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d

                        End If
                        calculs3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d

                        End If
                        calculs3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre5.Text = chiffre4g
                        calculs3.chiffre6.Text = chiffre1d

                        calculs3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' chiffre1d is 9, so a chiffre4g of 10 gives 10 − 9 and anything up to 9
                        ' puts 9 first.
                        If chiffre4g > chiffre1d Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g

                        End If
                        calculs3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))

                        If mul = 1 Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g

                        End If
                        calculs3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g

                        End If
                        calculs3.signe3.Text = ":"


                    End If
                End If
                ' Placeholders and disabled fields for missing rows, as in the other windows.
                If trd3 = 0 Then
                    calculs3.chiffre3.Text = "/"
                    calculs3.chiffre4.Text = "/"
                    calculs3.resultat2.Text = "/"
                    calculs3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs3.chiffre5.Text = "/"
                    calculs3.chiffre6.Text = "/"
                    calculs3.resultat3.Text = "/"
                    calculs3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs3.total.Text = "/"
                    calculs3.total.Enabled = False

                End If
                ' The same label rule as in the other windows, applied to this attempt's rows.
                If chiffremultiple = 1 Then
                    calculs3.m1.Text = (nombrechiffre) & " x"
                    calculs3.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calculs3.m3.Text = (nombrechiffre) & " x"
                        calculs3.m4.Text = (nombrechiffre) & " x"

                    End If
                    If trh3 = 1 Then
                        calculs3.m5.Text = (nombrechiffre) & " x"
                        calculs3.m6.Text = (nombrechiffre) & " x"
                    End If
                End If

            End If

        End If
        ' No attempt found an anchor, so the piece returns to triangle18_1's position; Enabled is
        ' left alone because nothing in this call disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_2.Top = triangle18_1.Top
            triangle18_2.Left = triangle18_1.Left
        End If

        ' At most one of the three trg flags can be 1, since each later attempt runs only when the
        ' earlier ones failed, so a placement adds exactly one to compteurtriangle before compteur
        ' shows it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
