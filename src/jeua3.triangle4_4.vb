' Decides where the dragged piece triangle4_4 lands when a mouse button is released over it, and
' turns an accepted landing into rows of arithmetic. For each candidate name "triangle{n}_{m}" it
' walks Panel1.Controls and treats disabled matches as pieces already fixed. It sets the couleur1
' and chiffre keys, calls couleur_triangle and chiffrage, and then reads couleur and chiffreg,
' chiffred or chiffreb. Those numbers are paired with the piece's own chiffre1g, chiffre1d and
' chiffre1h and written into a new calculseul form, one row per touching side. A rejected or
' unmatched drop puts the piece back on triangle4_1's position, while an accepted one is counted
' in compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Attempts run in a fixed order: the trg1 block first, the trg2 block only when trg1 stayed 0,
    ''' and the trg3 block only when both stayed 0. A drop near pieces on several sides is therefore
    ''' placed by the first block that snaps it. Within a block the steps are: snap to a first fixed
    ''' piece, test two more fixed pieces at exact offsets, reject an exact overlap, and only then
    ''' open the form. Every Exit Sub before the form skips both the form and the counter.
    ''' </summary>
    Private Sub triangle4_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_4.MouseUpEvent
        ' The right button hides this piece and shows triangle4_5 in front. The placement checks
        ' below do not run for triangle4_4 after a right release.
        If e.button = 2 Then
            triangle4_4.Visible = False
            triangle4_5.Visible = True
            triangle4_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; any button value other than 1 or 2 still runs the
        ' placement code below but leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False
        ' These flags record, per block, whether the piece snapped (trg1, trg2, trg3) and whether
        ' the two further neighbours matched (trd and trh). Later tests compare them with 0 and 1,
        ' so each must start at 0 on every release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers carried by triangle4_4 itself, one per side key. Each calculation row pairs
        ' one of them with the number chiffrage gives for the neighbour side that touches it; for
        ' example, row 1 of the trg1 form pairs chiffre2d with 6.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 8

        'triangle au dessus
        a = 1
        ' Scan for a fixed piece whose right-hand slot the drop is near. a runs 1 to 61 and b
        ' takes 1, 3 and 5, giving 183 names from triangle1_1 to triangle61_5, and Panel1.Controls
        ' is walked in full for each name. The scan does not stop at a match, so a later piece
        ' within range can move the piece again or reject it.
        Do
            b = 1
            Do
                triangle = "triangle" & a & "_" & b
                ' A name with no control on the panel produces no match and costs one full walk of
                ' the collection.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is taken as a fixed piece; this handler itself
                        ' disables triangle4_4 once it snaps it. The second test keeps the drop
                        ' above the base: triangle4_4.Top must be less than socle1.Top minus
                        ' triangle1_1.Height. With socle1.Top at 400 and a height of 50, a drop at
                        ' Top 349 qualifies and one at 350 does not.
                        If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight characters of "triangle" and
                            ' keeps the rest, up to 12 characters, so triangle12_3 gives the key
                            ' coul12_3d. The trailing letter picks which side of the fixed piece
                            ' is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle takes no arguments. The couleur value tested below
                            ' is whatever it leaves after couleur1 has been set, so the assignment
                            ' must come first.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of a slot at the
                            ' fixed piece's Top and its Left plus 30. With the fixed piece at Left
                            ' 100, Top 200, a drop at Left 137, Top 205 gives differences 7 and 5
                            ' and snaps. A drop at Left 141 gives 11 and is ignored for that
                            ' piece.
                            If triangle4_4.Top - ctrl.Top <= 10 And triangle4_4.Top - ctrl.Top >= -10 And triangle4_4.Left - (ctrl.Left + 30) <= 10 And triangle4_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only couleur codes 2 and 4 are accepted. Across the
                                ' method, code 4 is accepted on every side, while the b, d and g
                                ' keys each accept one other code: 1, 2 and 3 respectively.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also takes no arguments: the chiffre key set just
                                    ' before selects the side, and its result is read back from
                                    ' chiffred and kept in chiffre2d for row 1 of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the exact slot coordinates, and the
                                    ' neighbour checks below need them because they compare
                                    ' positions with = rather than a tolerance. Disabling the
                                    ' piece marks it as fixed in the same way the scans recognise
                                    ' other pieces.
                                    triangle4_4.Top = ctrl.Top
                                    triangle4_4.Left = ctrl.Left + 30
                                    triangle4_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A piece in range whose side code is refused sends
                                    ' triangle4_4 back onto triangle4_1's position and ends the
                                    ' handler, so no form opens and the counter is unchanged.
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                ' Only odd second indexes 1, 3 and 5 are tried, so even-numbered pieces such as
                ' triangle4_4 are never candidates in this scan.
                b = b + 2
            Loop While b <= 5
            a = a + 1
        Loop While a <= 61

        'triangle gauche
        If trg1 = 1 Then
            c = 1
            Do
                d = 1
                Do
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' With the first fixed piece at Left 100, the snapped piece sits
                                ' at 130, so this neighbour must have Left 160 and the same Top.
                                If triangle4_4.Left + 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 set to 1 makes row 2 of the form use chiffre3g; a
                                        ' missing neighbour leaves it 0 and row 2 shows slashes.
                                        trd1 = 1
                                    Else
                                        ' The piece has already been disabled by the snap, so it
                                        ' is enabled again as it goes back to triangle4_1's
                                        ' position. Otherwise it would stay marked as fixed away
                                        ' from any slot.
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        triangle4_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop While d <= 5
                c = c + 1
            Loop While c <= 61
        End If

        'triangle bas
        If trg1 = 1 Then
            f = 1
            Do
                g = 1
                Do
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With the snapped piece at Top 200, Left 130, the matching piece
                                ' must be at Top 147, Left 130.
                                If triangle4_4.Top - 53 = ctrl3.Top And triangle4_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rejection as on the g side: re-enable, return to
                                        ' triangle4_1's position, and stop before any form or
                                        ' count.
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        triangle4_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop While g <= 5
                f = f + 1
            Loop While f <= 61
        End If

        'triangle sur place
        h = 1
        Do
            i = 2
            Do
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle4_4 is itself among the names scanned and is disabled after
                            ' a snap. Without the name test it would always match its own
                            ' position, and every snapped drop would be cancelled.
                            If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then
                                triangle4_4.Enabled = True
                                triangle4_4.Top = triangle4_1.Top
                                triangle4_4.Left = triangle4_1.Left
                                triangle4_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                ' i steps 2, 4, 6, the complement of the odd indexes used by the neighbour scans.
                i = i + 2
            Loop While i <= 6
            h = h + 1
        Loop While h <= 61

        'calcul en face de moi
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()

            'première opération
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater is written first, with
                ' chiffre1g first on a tie. With chiffre2d 3 and chiffre1g 6, the row reads 6 - 3
                ' rather than 3 - 6.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields 1 or 2
                ' with equal odds: Rnd lies in [0, 1), so the sum lies in [1, 3). The two factors
                ' therefore appear in a random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, so the number that compares
                ' greater is the dividend. An operation value outside 1 to 4 fills nothing in the
                ' row.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            'deuxième opération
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
                    ' Each row draws its own order, so two product rows of one form can show their
                    ' factors in different orders.
                    mul = Int((2 * Rnd()) + 1)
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

            'Troisième opération
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A row whose neighbour was not found shows "/" in both operands and in the result.
            ' The result field is disabled so nothing can be typed there.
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

            ' total is blanked only when both extra rows are missing, so a single row gives no
            ' total while two or three rows keep it.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label of an active row gets nombrechiffre
            ' followed by " x". Labels m3 to m6 of missing rows are left as they are.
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

        'triangle deuxième couronne et + (trg1=0)
        If trg1 = 0 Then
            'triangle a gauche
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is 10 pixels around a slot at the fixed piece's
                                ' Left minus 30. With a fixed piece at Left 100, Top 200, drops
                                ' with Left 60 to 80 and Top 190 to 210 snap to Left 70, Top 200.
                                If triangle4_4.Top - ctrl.Top <= 10 And triangle4_4.Top - ctrl.Top >= -10 And triangle4_4.Left - (ctrl.Left - 30) <= 10 And triangle4_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_4.Top = ctrl.Top
                                        triangle4_4.Left = ctrl.Left - 30
                                        triangle4_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop While b <= 5
                a = a + 1
            Loop While a <= 61

            'triangle droit
            If trg2 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_4.Left - 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The snap already disabled the piece, so it is
                                            ' enabled again as it goes back to triangle4_1's
                                            ' position.
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop While d <= 5
                    c = c + 1
                Loop While c <= 61
            End If

            'triangle bas
            If trg2 = 1 Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle4_4.Top - 53 = ctrl3.Top And triangle4_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop While g <= 5
                    f = f + 1
                Loop While f <= 61
            End If

            'triangle sur place
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then
                                    triangle4_4.Enabled = True
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    triangle4_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop While i <= 6
                h = h + 1
            Loop While h <= 61

            'calcul a gauche
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                'première opération
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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

                'deuxième operation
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
                        mul = Int((2 * Rnd()) + 1)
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

                'Troisième operation
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and locked as in the first form, including the total
                ' when both extra rows are absent.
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

                ' Multiplier labels follow the same rule: row 1 always, and rows 2 and 3 only when
                ' their neighbour matched.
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

        'triangle trois branches
        If trg1 = 0 And trg2 = 0 Then
            'triangle du bas
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is 10 pixels around a slot 53 pixels below the
                                ' fixed piece. With the fixed piece at Left 100, Top 200, a drop
                                ' at Left 95, Top 260 gives differences -5 and 7 and snaps to Left
                                ' 100, Top 253.
                                If triangle4_4.Top - ctrl.Top - 53 <= 10 And triangle4_4.Top - ctrl.Top - 53 >= -10 And triangle4_4.Left - ctrl.Left <= 10 And triangle4_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle4_4.Top = ctrl.Top + 53
                                        triangle4_4.Left = ctrl.Left
                                        triangle4_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop While b <= 5
                a = a + 1
            Loop While a <= 61

            'triangle droit
            If trg3 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_4.Left - 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop While d <= 5
                    c = c + 1
                Loop While c <= 61
            End If

            'triangle gauche
            If trg3 = 1 Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_4.Left + 30 = ctrl3.Left And triangle4_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop While g <= 5
                    f = f + 1
                Loop While f <= 61
            End If

            'triangle sur place
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then
                                    triangle4_4.Enabled = True
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    triangle4_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop While i <= 6
                h = h + 1
            Loop While h <= 61

            'calcul en bas
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                'première opération
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If

                'deuxième operation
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
                        mul = Int((2 * Rnd()) + 1)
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

                'Troisième operation
                If trh3 = 1 Then
                    ' Row 3 here uses chiffre4g and chiffre1d, unlike the other two forms, because
                    ' the third neighbour in this block is the one found 30 pixels to the right.
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and locked as in the other forms.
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

        ' No block snapped, so the drop is undone by moving the piece onto triangle4_1's position.
        ' No form was opened and the counter is left alone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_4.Top = triangle4_1.Top
            triangle4_4.Left = triangle4_1.Left
        End If

        ' At most one of the three flags can be 1, since each later block runs only when the
        ' earlier flags are 0. Each accepted drop therefore adds exactly one to compteurtriangle,
        ' which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
