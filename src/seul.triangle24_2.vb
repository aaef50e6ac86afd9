' Handles the mouse release on the triangle24_2 picture control, which is dropped onto a board of
' triangle pictures on Panel1. On release the piece tries up to three placements in a fixed order:
' beside a placed triangle on its left, beside one on its right, or below one. An accepted
' placement snaps the piece to exact coordinates, scans for further neighbours at exact offsets
' from there, and rejects the drop if another placed piece already sits on that spot. Sides are
' matched through the couleur and chiffre fields, which are read after couleur_triangle and
' chiffrage are called with a name built from "coul", the neighbour's index and a side letter. A
' successful drop opens a calculseul form with one arithmetic row per matched side and raises the
' placed-piece counter; a failed drop returns the piece to triangle24_1's position.
Imports System.Media
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every stage hands its result to the next only through class-level fields (trg*, trd*, trh*,
    ''' chiffre*, couleur, couleur1, chiffre), so the stages must keep the order written. Each Exit
    ''' Sub below leaves the counter unchanged and opens no calculseul form.
    ''' </summary>
    Private Sub triangle24_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_2.MouseUpEvent

        ' Right button (2) swaps in triangle24_3 and brings it to the front. The drop tests below do
        ' not run for triangle24_2.
        If e.button = 2 Then
            triangle24_2.Visible = False
            triangle24_3.Visible = True
            triangle24_3.BringToFront()
            ' Leaving here also skips the flag reset below, so trg1 to trh3 keep their values from
            ' the previous drop until the next non-right-button release.
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. Any other button except 2 leaves it as it was,
        ' but the drop tests below still run.
        If e.button = 1 Then
            _mouseDown = False
        End If


       
        ' These flags are not declared in this handler, so they outlive it. Resetting them on
        ' every drop stops an earlier drop's result from choosing a placement or filling
        ' calculation rows this time.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own numbers for its three sides. chiffre1g is paired with a left neighbour's
        ' d value, chiffre1d with a right neighbour's g value, and chiffre1h with a b value from
        ' the triangle above or below. They are fixed for triangle24_2.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 4
        '################################### test triangle bonnes positions
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps the index
                ' part. For "triangle24_1" it yields "24_1", so couleur1 becomes "coul24_1d".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A piece is disabled once it snaps into place, so a disabled control here
                        ' counts as one already on the board. The Top test keeps this placement
                        ' for drops at least one triangle height above socle1. For example, with
                        ' socle1.Top 500 and triangle1_1.Height 53, Top must be below 447.
                        If ctrl.Enabled = False And triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The check below reads couleur right after this call, so couleur1
                            ' must be built before the call.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the slot just right of
                            ' ctrl, at ctrl.Left + 30 with the same Top. Example: ctrl at Left
                            ' 200, Top 100 and piece at Left 235, Top 95 give 5 and -5, both in
                            ' range, so the piece snaps to 230, 100.
                            If triangle24_2.Top - ctrl.Top <= 10 And triangle24_2.Top - ctrl.Top >= -10 And triangle24_2.Left - (ctrl.Left + 30) <= 10 And triangle24_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The right-hand side of a left neighbour must carry code 1 or 4.
                                ' Code 4 is accepted in every direction tested in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage, which is called with
                                    ' the same "coul…d" name. The value becomes the neighbour's
                                    ' number in the first calculation row.
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters: the neighbour and
                                    ' overlap checks below compare positions with =, not with a
                                    ' tolerance.
                                    triangle24_2.Top = ctrl.Top
                                    triangle24_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for later scans. It
                                    ' is also why the rejections in the neighbour passes set
                                    ' Enabled back to True.
                                    triangle24_2.Enabled = False
                                    ' The loops do not stop at the first match. If several placed
                                    ' triangles are in range, the last one visited sets the
                                    ' position and chiffre2d.
                                    trg1 = 1

                                Else
                                    ' A colour mismatch sends the piece back to triangle24_1's
                                    ' position and ends the handler, so no later placement is
                                    ' tried for this drop.
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '----------------------------------------------------------------triangle_a_gauche/droite-----------------------------------------------
        If trg1 = 1 Then
            ' Runs only after a left-neighbour snap. It looks for a placed triangle exactly 30
            ' pixels to the right of the snapped piece and reads that triangle's g side.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only works because the piece was snapped. A
                                ' neighbour even one pixel off is ignored rather than rejected.
                                If (triangle24_2.Left + 30) = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                    ' The left-hand side of a right neighbour must carry code 3 or
                                    ' 4, mirroring the 1-or-4 rule used for a left neighbour.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first number of the second
                                        ' calculation row and is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on this side undoes the whole drop. The piece
                                        ' returns home and is re-enabled, since the snap above had
                                        ' disabled it.
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        triangle24_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        '----------------------------------------------------------------------------------------------------------------------------------------

        '-------------------------------------------------------------haut/bas-------------------------------------------------------------
        If trg1 = 1 Then
            ' Looks for a placed triangle exactly 53 pixels above the snapped piece at the same
            ' Left, and reads its b side. For example, a piece at Top 300 matches a triangle at
            ' Top 247.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle24_2.Top - 53) = ctrl3.Top And triangle24_2.Left = ctrl3.Left Then
                                    ' A triangle above must show code 2 or 4 on its b side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third calculation row, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        triangle24_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        '--------------------------------------------------------------------------------------------------------------------------------------------
        '------------------------------------------------test si le triangle sort de son emplacement------------------------------------------------
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle24_2 is itself in this scanned set and is disabled after a
                            ' snap, so its own name is excluded. Without that check every
                            ' successful snap would be refused here.
                            If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                ' Enabled is set back to True so that a refused piece can be
                                ' dragged and placed again.
                                triangle24_2.Enabled = True
                                triangle24_2.Top = triangle24_1.Top
                                triangle24_2.Left = triangle24_1.Left
                                triangle24_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '----------------------------------------------------------------------------------------------------------------------------------
        '---------------------------------------------------------calcul--------------------------------------------------------------------
        If trg1 = 1 Then
            ' Each accepted drop creates and shows a new calculseul form and fills its rows from
            ' the numbers gathered above. Row one always exists once trg1 is 1.
            Dim calculer As New calculseul
            calculer.Show()
            ' Timer2 is started and valide set to "1" together with every calculation form opened
            ' in this handler.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves row one's numbers and sign as the form created them.
            Select Case operation
                Case 1
                    calculer.chiffre1.Text = chiffre2d
                    calculer.chiffre2.Text = chiffre1g
                    calculer.signe1.Text = "+"
                Case 2
                    ' For subtraction the larger number goes first, so the displayed difference is
                    ' never negative. Example: chiffre2d 3 and chiffre1g 6 give "6 - 3". With
                    ' equal numbers the Else branch puts chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        calculer.chiffre1.Text = chiffre2d
                        calculer.chiffre2.Text = chiffre1g
                    Else
                        calculer.chiffre1.Text = chiffre1g
                        calculer.chiffre2.Text = chiffre2d
                    End If
                    calculer.signe1.Text = "-"
                Case 3
                    ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) yields 1 or 2,
                    ' since Rnd is in [0, 1), so each operand order has about even odds for
                    ' multiplication.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculer.chiffre1.Text = chiffre2d
                        calculer.chiffre2.Text = chiffre1g
                    Else
                        calculer.chiffre1.Text = chiffre1g
                        calculer.chiffre2.Text = chiffre2d
                    End If
                    calculer.signe1.Text = "x"
                Case 4
                    ' Division also puts the larger number first. Example: chiffre2d 2 and
                    ' chiffre1g 8 give "8 : 2". Nothing here checks that the quotient is a whole
                    ' number.
                    If chiffre2d > chiffre1g Then
                        calculer.chiffre1.Text = chiffre2d
                        calculer.chiffre2.Text = chiffre1g
                    Else
                        calculer.chiffre1.Text = chiffre1g
                        calculer.chiffre2.Text = chiffre2d
                    End If
                    calculer.signe1.Text = ":"
            End Select
            ' Row two is filled only when a right neighbour matched. Otherwise the placeholder
            ' block below fills it.
            If trd1 = 1 Then
                Select Case operation
                    Case 1
                        ' The right neighbour's g number goes before the piece's own d number, the
                        ' same order as row one.
                        calculer.chiffre3.Text = chiffre3g
                        calculer.chiffre4.Text = chiffre1d
                        calculer.signe2.Text = "+"
                    Case 2
                        If chiffre3g > chiffre1d Then
                            calculer.chiffre3.Text = chiffre3g
                            calculer.chiffre4.Text = chiffre1d
                        Else
                            calculer.chiffre3.Text = chiffre1d
                            calculer.chiffre4.Text = chiffre3g
                        End If
                        calculer.signe2.Text = "-"
                    Case 3
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer.chiffre3.Text = chiffre3g
                            calculer.chiffre4.Text = chiffre1d
                        Else
                            calculer.chiffre3.Text = chiffre1d
                            calculer.chiffre4.Text = chiffre3g
                        End If
                        calculer.signe2.Text = "x"
                    Case 4
                        If chiffre3g > chiffre1d Then
                            calculer.chiffre3.Text = chiffre3g
                            calculer.chiffre4.Text = chiffre1d
                        Else
                            calculer.chiffre3.Text = chiffre1d
                            calculer.chiffre4.Text = chiffre3g
                        End If
                        calculer.signe2.Text = ":"
                End Select
            End If
            ' Row three is filled only when a matching triangle was found above.
            If trh1 = 1 Then
                Select Case operation
                    Case 1
                        calculer.chiffre5.Text = chiffre4b
                        calculer.chiffre6.Text = chiffre1h
                        calculer.signe3.Text = "+"
                    Case 2
                        If chiffre4b > chiffre1h Then
                            calculer.chiffre5.Text = chiffre4b
                            calculer.chiffre6.Text = chiffre1h
                        Else
                            calculer.chiffre5.Text = chiffre1h
                            calculer.chiffre6.Text = chiffre4b
                        End If
                        calculer.signe3.Text = "-"
                    Case 3
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer.chiffre5.Text = chiffre4b
                            calculer.chiffre6.Text = chiffre1h
                        Else
                            calculer.chiffre5.Text = chiffre1h
                            calculer.chiffre6.Text = chiffre4b
                        End If
                        calculer.signe3.Text = "x"
                    Case 4
                        If chiffre4b > chiffre1h Then
                            calculer.chiffre5.Text = chiffre4b
                            calculer.chiffre6.Text = chiffre1h
                        Else
                            calculer.chiffre5.Text = chiffre1h
                            calculer.chiffre6.Text = chiffre4b
                        End If
                        calculer.signe3.Text = ":"
                End Select
            End If
            ' Rows with no matching neighbour show "/" in every field, and their result box is
            ' disabled so no answer can be typed into it.
            If trd1 = 0 Then
                calculer.chiffre3.Text = "/"
                calculer.chiffre4.Text = "/"
                calculer.resultat2.Text = "/"
                calculer.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculer.chiffre5.Text = "/"
                calculer.chiffre6.Text = "/"
                calculer.resultat3.Text = "/"
                calculer.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row one stands alone, i.e. when neither a right
            ' neighbour nor a triangle above matched.
            If trd1 = 0 And trh1 = 0 Then
                calculer.total.Text = "/"
                calculer.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written to m1 and m2,
            ' and to the pairs for rows two and three only when those rows have a neighbour.
            If chiffremultiple = 1 Then
                calculer.m1.Text = nombrechiffre & " x"
                calculer.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculer.m3.Text = nombrechiffre & " x"
                    calculer.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculer.m5.Text = nombrechiffre & " x"
                    calculer.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '-------------------------------------------------------agrandissement horizontale a droite--------------------------------------------------
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' Same gate as the first placement: only already placed triangles, and
                            ' only while the piece is more than one triangle height above socle1.
                            If ctrl.Enabled = False And triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Mirror of the first tolerance test. The target slot is ctrl.Left
                                ' - 30, so a ctrl at Left 200 attracts drops with Left between 160
                                ' and 180 and snaps them to 170.
                                If triangle24_2.Top - ctrl.Top <= 10 And triangle24_2.Top - ctrl.Top >= -10 And triangle24_2.Left - (ctrl.Left - 30) <= 10 And triangle24_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here ctrl is the right neighbour, so its g side is tested
                                    ' and must show 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes row one's first number, paired with
                                        ' chiffre1d, the piece's side that faces this neighbour.
                                        chiffre2g = chiffreg
                                        triangle24_2.Top = ctrl.Top
                                        triangle24_2.Left = ctrl.Left - 30
                                        triangle24_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this placement, never in the other
                                        ' two, and is not cleared at the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------------------------------------------------triangle_a_gauche/droite-----------------------------------------------
            If trg2 = 1 Then
                ' After a right-neighbour snap, looks for a placed triangle exactly 30 pixels to
                ' the left and reads its d side.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle24_2.Left - 30) = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                        ' A left neighbour's d side must show 1 or 4, the same
                                        ' rule as in the first placement.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row two and is paired with
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            '----------------------------------------------------------------------------------------------------------------------------------------

            '-------------------------------------------------------------haut/bas-------------------------------------------------------------
            If trg2 = 1 Then
                ' The check for a triangle above is the same as after the first placement, 53
                ' pixels up at the same Left, and writes the same chiffre4b field.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle24_2.Top - 53) = ctrl3.Top And triangle24_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '--------------------------------------------------------------------------------------------------------------------------------------------
            '------------------------------------------------test si le triangle sort de son emplacement------------------------------------------------
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                    triangle24_2.Enabled = True
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    triangle24_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------------------------------------------------------------------------------------------------------------------
            '---------------------------------------------------------calcul--------------------------------------------------------------------
            If trg2 = 1 Then
                ' Fills the form as after the first placement, with the roles mirrored: row one
                ' pairs chiffre2g with chiffre1d and row two pairs chiffre3d with chiffre1g.
                Dim calculer As New calculseul
                calculer.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                Select Case operation
                    Case 1
                        calculer.chiffre1.Text = chiffre2g
                        calculer.chiffre2.Text = chiffre1d
                        calculer.signe1.Text = "+"
                    Case 2
                        ' Example for subtraction: chiffre2g 2 and chiffre1d 9 give "9 - 2".
                        If chiffre2g > chiffre1d Then
                            calculer.chiffre1.Text = chiffre2g
                            calculer.chiffre2.Text = chiffre1d
                        Else
                            calculer.chiffre1.Text = chiffre1d
                            calculer.chiffre2.Text = chiffre2g
                        End If
                        calculer.signe1.Text = "-"
                    Case 3
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer.chiffre1.Text = chiffre2g
                            calculer.chiffre2.Text = chiffre1d
                        Else
                            calculer.chiffre1.Text = chiffre1d
                            calculer.chiffre2.Text = chiffre2g
                        End If
                        calculer.signe1.Text = "x"
                    Case 4
                        If chiffre2g > chiffre1d Then
                            calculer.chiffre1.Text = chiffre2g
                            calculer.chiffre2.Text = chiffre1d
                        Else
                            calculer.chiffre1.Text = chiffre1d
                            calculer.chiffre2.Text = chiffre2g
                        End If
                        calculer.signe1.Text = ":"
                End Select
                ' Row two here depends on trd2, the left-neighbour flag for this placement.
                If trd2 = 1 Then
                    Select Case operation
                        Case 1
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                            calculer.signe2.Text = "+"
                        Case 2
                            If chiffre3d > chiffre1g Then
                                calculer.chiffre3.Text = chiffre3d
                                calculer.chiffre4.Text = chiffre1g
                            Else
                                calculer.chiffre3.Text = chiffre1g
                                calculer.chiffre4.Text = chiffre3d
                            End If
                            calculer.signe2.Text = "-"
                        Case 3
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculer.chiffre3.Text = chiffre3d
                                calculer.chiffre4.Text = chiffre1g
                            Else
                                calculer.chiffre3.Text = chiffre1g
                                calculer.chiffre4.Text = chiffre3d
                            End If
                            calculer.signe2.Text = "x"
                        Case 4
                            If chiffre3d > chiffre1g Then
                                calculer.chiffre3.Text = chiffre3d
                                calculer.chiffre4.Text = chiffre1g
                            Else
                                calculer.chiffre3.Text = chiffre1g
                                calculer.chiffre4.Text = chiffre3d
                            End If
                            calculer.signe2.Text = ":"
                    End Select
                End If
                ' Row three uses the same numbers as in the first placement, chiffre4b against
                ' chiffre1h.
                If trh2 = 1 Then
                    Select Case operation
                        Case 1
                            calculer.chiffre5.Text = chiffre4b
                            calculer.chiffre6.Text = chiffre1h
                            calculer.signe3.Text = "+"
                        Case 2
                            If chiffre4b > chiffre1h Then
                                calculer.chiffre5.Text = chiffre4b
                                calculer.chiffre6.Text = chiffre1h
                            Else
                                calculer.chiffre5.Text = chiffre1h
                                calculer.chiffre6.Text = chiffre4b
                            End If
                            calculer.signe3.Text = "-"
                        Case 3
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculer.chiffre5.Text = chiffre4b
                                calculer.chiffre6.Text = chiffre1h
                            Else
                                calculer.chiffre5.Text = chiffre1h
                                calculer.chiffre6.Text = chiffre4b
                            End If
                            calculer.signe3.Text = "x"
                        Case 4
                            If chiffre4b > chiffre1h Then
                                calculer.chiffre5.Text = chiffre4b
                                calculer.chiffre6.Text = chiffre1h
                            Else
                                calculer.chiffre5.Text = chiffre1h
                                calculer.chiffre6.Text = chiffre4b
                            End If
                            calculer.signe3.Text = ":"
                    End Select
                End If
                ' Placeholders and disabling follow the trd2 and trh2 flags, so they describe only
                ' this placement's matches.
                If trd2 = 0 Then
                    calculer.chiffre3.Text = "/"
                    calculer.chiffre4.Text = "/"
                    calculer.resultat2.Text = "/"
                    calculer.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculer.chiffre5.Text = "/"
                    calculer.chiffre6.Text = "/"
                    calculer.resultat3.Text = "/"
                    calculer.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculer.total.Text = "/"
                    calculer.total.Enabled = False
                End If
                ' When chiffremultiple is 1, m1 and m2 get the nombrechiffre prefix here too, and
                ' the pairs for rows two and three only when trd2 or trh2 is set.
                If chiffremultiple = 1 Then
                    calculer.m1.Text = nombrechiffre & " x"
                    calculer.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculer.m3.Text = nombrechiffre & " x"
                        calculer.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculer.m5.Text = nombrechiffre & " x"
                        calculer.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '---------------------------------------------------------------------------------------------------------------------------------------
        '------------------------------------------------------horizontale_a_gauche-------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The height gate still applies here, even though the piece will snap
                            ' 53 pixels below ctrl.
                            If ctrl.Enabled = False And triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target slot is directly below ctrl at ctrl.Top + 53 with the
                                ' same Left. Example: ctrl at Top 100 and Left 200, and the piece
                                ' at Top 158, Left 195, give 5 and -5, so it snaps to 153, 200.
                                If triangle24_2.Top - ctrl.Top - 53 <= 10 And triangle24_2.Top - ctrl.Top - 53 >= -10 And (triangle24_2.Left - ctrl.Left <= 10 And triangle24_2.Left - ctrl.Left >= -10) Then
                                    ' The triangle above must show 2 or 4 on its b side, the same
                                    ' rule as the neighbour-above checks in the other placements.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b becomes row one's first number, paired with
                                        ' chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle24_2.Top = ctrl.Top + 53
                                        triangle24_2.Left = ctrl.Left
                                        triangle24_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------------------------------------------------triangle_a_gauche/droite-----------------------------------------------
            If trg3 = 1 Then
                ' After snapping below a triangle, looks for a placed triangle exactly 30 pixels
                ' to the left and reads its d side into chiffre3d for row two.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle24_2.Left - 30) = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '----------------------------------------------------------------------------------------------------------------------------------------

            '-------------------------------------------------------------gauche/droite-------------------------------------------------------------
            If trg3 = 1 Then
                ' Looks for a placed triangle exactly 30 pixels to the right and reads its g side.
                ' Although its flag is named trh3, this is a side neighbour.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle24_2.Left + 30) = ctrl3.Left And triangle24_2.Top = ctrl3.Top Then
                                        ' The right neighbour's g side must show 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            ' trh3 set here means a right neighbour matched, and
                                            ' it fills row three with chiffre4g against chiffre1d.
                                            trh3 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '--------------------------------------------------------------------------------------------------------------------------------------------
            '------------------------------------------------test si le triangle sort de son emplacement------------------------------------------------
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                    triangle24_2.Enabled = True
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    triangle24_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------------------------------------------------------------------------------------------------------------------
            '---------------------------------------------------------calcul--------------------------------------------------------------------
            If trg3 = 1 Then
                ' Row one pairs the triangle above with the piece's h side, row two the left
                ' neighbour and row three the right neighbour.
                Dim calculer As New calculseul
                calculer.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                Select Case operation
                    Case 1
                        calculer.chiffre1.Text = chiffre2b
                        calculer.chiffre2.Text = chiffre1h
                        calculer.signe1.Text = "+"
                    Case 2
                        ' Example for subtraction: chiffre2b 7 and chiffre1h 4 give "7 - 4". An
                        ' equal pair puts chiffre1h first.
                        If chiffre2b > chiffre1h Then
                            calculer.chiffre1.Text = chiffre2b
                            calculer.chiffre2.Text = chiffre1h
                        Else
                            calculer.chiffre1.Text = chiffre1h
                            calculer.chiffre2.Text = chiffre2b
                        End If
                        calculer.signe1.Text = "-"
                    Case 3
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculer.chiffre1.Text = chiffre2b
                            calculer.chiffre2.Text = chiffre1h
                        Else
                            calculer.chiffre1.Text = chiffre1h
                            calculer.chiffre2.Text = chiffre2b
                        End If
                        calculer.signe1.Text = "x"
                    Case 4
                        If chiffre2b > chiffre1h Then
                            calculer.chiffre1.Text = chiffre2b
                            calculer.chiffre2.Text = chiffre1h
                        Else
                            calculer.chiffre1.Text = chiffre1h
                            calculer.chiffre2.Text = chiffre2b
                        End If
                        calculer.signe1.Text = ":"
                End Select
                ' Row two uses chiffre3d against chiffre1g, the same pairing as for a left
                ' neighbour in the second placement.
                If trd3 = 1 Then
                    Select Case operation
                        Case 1
                            calculer.chiffre3.Text = chiffre3d
                            calculer.chiffre4.Text = chiffre1g
                            calculer.signe2.Text = "+"
                        Case 2
                            If chiffre3d > chiffre1g Then
                                calculer.chiffre3.Text = chiffre3d
                                calculer.chiffre4.Text = chiffre1g
                            Else
                                calculer.chiffre3.Text = chiffre1g
                                calculer.chiffre4.Text = chiffre3d
                            End If
                            calculer.signe2.Text = "-"
                        Case 3
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculer.chiffre3.Text = chiffre3d
                                calculer.chiffre4.Text = chiffre1g
                            Else
                                calculer.chiffre3.Text = chiffre1g
                                calculer.chiffre4.Text = chiffre3d
                            End If
                            calculer.signe2.Text = "x"
                        Case 4
                            If chiffre3d > chiffre1g Then
                                calculer.chiffre3.Text = chiffre3d
                                calculer.chiffre4.Text = chiffre1g
                            Else
                                calculer.chiffre3.Text = chiffre1g
                                calculer.chiffre4.Text = chiffre3d
                            End If
                            calculer.signe2.Text = ":"
                    End Select
                End If
                ' Row three here is the right neighbour, chiffre4g against chiffre1d, not a
                ' triangle above as in the first two placements.
                If trh3 = 1 Then
                    Select Case operation
                        Case 1
                            calculer.chiffre5.Text = chiffre4g
                            calculer.chiffre6.Text = chiffre1d
                            calculer.signe3.Text = "+"
                        Case 2
                            If chiffre4g > chiffre1d Then
                                calculer.chiffre5.Text = chiffre4g
                                calculer.chiffre6.Text = chiffre1d
                            Else
                                calculer.chiffre5.Text = chiffre1d
                                calculer.chiffre6.Text = chiffre4g
                            End If
                            calculer.signe3.Text = "-"
                        Case 3
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calculer.chiffre5.Text = chiffre4g
                                calculer.chiffre6.Text = chiffre1d
                            Else
                                calculer.chiffre5.Text = chiffre1d
                                calculer.chiffre6.Text = chiffre4g
                            End If
                            calculer.signe3.Text = "x"
                        Case 4
                            If chiffre4g > chiffre1d Then
                                calculer.chiffre5.Text = chiffre4g
                                calculer.chiffre6.Text = chiffre1d
                            Else
                                calculer.chiffre5.Text = chiffre1d
                                calculer.chiffre6.Text = chiffre4g
                            End If
                            calculer.signe3.Text = ":"
                    End Select
                End If
                ' Placeholders follow trd3 and trh3, so a missing side neighbour shows "/" in its
                ' row.
                If trd3 = 0 Then
                    calculer.chiffre3.Text = "/"
                    calculer.chiffre4.Text = "/"
                    calculer.resultat2.Text = "/"
                    calculer.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculer.chiffre5.Text = "/"
                    calculer.chiffre6.Text = "/"
                    calculer.resultat3.Text = "/"
                    calculer.resultat3.Enabled = False
                End If
                ' The total box is disabled only when the snap below a triangle found no side
                ' neighbour.
                If trd3 = 0 And trh3 = 0 Then
                    calculer.total.Text = "/"
                    calculer.total.Enabled = False
                End If
                ' When chiffremultiple is 1, the nombrechiffre prefix is handled as in the other
                ' placements and follows trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculer.m1.Text = nombrechiffre & " x"
                    calculer.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculer.m3.Text = nombrechiffre & " x"
                        calculer.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculer.m5.Text = nombrechiffre & " x"
                        calculer.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '-----------------------------------------------------------------------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_2.Top = triangle24_1.Top
            triangle24_2.Left = triangle24_1.Left
        End If
        ' Reached only when a placement snapped and survived the colour and overlap checks, so
        ' each accepted drop raises compteurtriangle by exactly one, e.g. from 4 to 5, and shows
        ' it in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
