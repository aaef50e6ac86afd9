' Handles the mouse release over the draggable piece triangle35_4. A right-button release swaps it
' for triangle35_5. Any other release tests the piece against pieces already placed in Panel1,
' using three fit attempts in a fixed order: just right of a placed piece, just left of one, then
' directly under one. The first attempt that lands in range snaps the piece to grid coordinates,
' disables it to mark it placed, and then looks for further neighbours at exact offsets. Every
' touching pair of sides must carry an accepted colour code, and the pairs' numbers become up to
' three exercises in a new calculseul window. A colour clash or an overlap with a placed
' even-suffix piece sends the piece back to triangle35_1's spot, while any snap raises the
' placed-piece counter.
Option Strict Off
Option Explicit On
Partial Public Class jeua2
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' All shared state lives in form-level variables. couleur1 or chiffre is set before each call
    ''' to couleur_triangle or chiffrage, and couleur, chiffreg, chiffred or chiffreb is read right
    ''' after it, so each set-call-read step must stay in that order.
    ''' </summary>
    Private Sub triangle35_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_4.MouseUpEvent
        ' Button 2 is the right button: the piece is hidden and triangle35_5 is shown on top in
        ' its place, with no placement test at all.
        If e.button = 2 Then
            triangle35_4.Visible = False
            triangle35_5.Visible = True
            triangle35_5.BringToFront()
            Exit Sub


        End If

        If e.button = 1 Then




            ' The left button ends the drag. The placement checks below run for any button but the
            ' right one.
            _mouseDown = False

        End If

        ' All nine flags are cleared on each release so an earlier drop cannot leak into this one.
        ' trg1, trg2 and trg3 record which fit attempt snapped, and the matching trd and trh flags
        ' record the extra neighbours found for that attempt.
        trg1 = 0
        trd1 = 0

        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'chiffre1ggg* et chiffre1ddd* la detection cette couleur 1g ou 1d par rapport a  ceux du triangle5

        chiffre1g = 3
        chiffre1d = 4
        chiffre1h = 9


        ''''''''''triangle gauche
        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are scanned, across 61 rows, so up to 183 names.
            ' Even-suffix pieces are handled only by the overlap test further down.
            For b = 1 To 5 Step 2

                ' Builds names such as triangle7_3, and a control takes part only when its Name
                ' matches exactly, so every name costs a full pass over Panel1.Controls.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, which is the same mark this
                        ' handler sets on a snap. The height test allows snapping only while the
                        ' piece's Top is more than one triangle1_1 height above socle1's Top; with
                        ' socle1 at 500 and a height of 50, the Top must be below 450.
                        If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_3 yields coul7_3d. The d suffix is used because in this
                            ' attempt the placed piece's d side meets this piece's g side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' This is a snap window of plus or minus 10 pixels on both axes,
                            ' around the spot 30 pixels right of the placed piece. With the placed
                            ' piece at Left 100, Top 200 and a drop at Left 137, Top 195, the
                            ' differences are 137 - 130 = 7 and 195 - 200 = -5, both in range, so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle35_4.Top - ctrl.Top <= 10 And triangle35_4.Top - ctrl.Top >= -10 And triangle35_4.Left - (ctrl.Left + 30) <= 10 And triangle35_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour 3 or 4 accepts the fit. Any other value sends the piece
                                ' back to triangle35_1's position and ends the handler, so no
                                ' exercise window opens. The scan does not stop after a fit, so
                                ' another placed piece in range is also tested and may override
                                ' this one.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is copied at once into chiffre2d because the
                                    ' exercise rows are filled only after every scan has run.
                                    chiffre2d = chiffred

                                    ' Snapping to the placed piece's exact coordinates is what
                                    ' lets the neighbour checks below compare with plain equality
                                    ' rather than a tolerance.
                                    triangle35_4.Top = ctrl.Top
                                    triangle35_4.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed, using the same
                                    ' Enabled test the scans apply to every other piece.
                                    triangle35_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left

                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next ctrl

            Next b

        Next a

        ''''triangle droit
        If trg1 = 1 Then
            ' This runs only after a snap. It looks for a placed odd-suffix piece exactly 30
            ' pixels to the right at the same Top, whose g side meets this piece's d side.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle35_4.Left + 30 = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then

                                    ' Colour 1 or 4 accepts this neighbour and sets trd1, which
                                    ' opens row two of the exercise. A clash re-enables the piece,
                                    ' undoing the placed mark from the snap, before sending it
                                    ' back.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left

                                        triangle35_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If


                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ''' triangle haut
        If trg1 = 1 Then
            ' This looks for an upper neighbour: a placed odd-suffix piece at the same Left and
            ' exactly 53 pixels higher, whose b side must be colour 2 or 4. Its number goes to
            ' chiffre4b and trh1 opens row three.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle35_4.Top - 53 = ctrl3.Top And triangle35_4.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left

                                        triangle35_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        '''' 3eme test triangle hypo
        For h = 1 To 61
            ' This is the overlap test on even suffixes 2, 4 and 6. Any such placed piece with
            ' exactly the same Top and Left refuses the drop, and the test runs whether or not a
            ' snap happened.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle35_4 has an even suffix itself and, once snapped, is
                            ' disabled at its own position, so its name is excluded; without that
                            ' exclusion every snapped drop would reject itself.
                            If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                triangle35_4.Enabled = True
                                triangle35_4.Top = triangle35_1.Top
                                triangle35_4.Left = triangle35_1.Left
                                triangle35_4.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        '''''''''''''operation 


        If trg1 = 1 Then
            ' One calculseul window opens per successful drop. Row one always holds the snapped
            ' pair, while rows two and three hold only the neighbours that were found.
            Dim frm7 As New calculseul
            frm7.Show()

            ' The sign labels show that operation 1 is addition, 2 subtraction, 3 multiplication
            ' and 4 division. For any other value no branch writes row one.
            If operation = 1 Then
                frm7.chiffre1.Text = chiffre2d
                frm7.chiffre2.Text = chiffre1g
                frm7.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the larger value first, as compared by the >
                ' operator, so chiffre2d 2 and chiffre1g 3 display as 3 - 2.
                If chiffre2d > chiffre1g Then
                    frm7.chiffre1.Text = chiffre2d
                    frm7.chiffre2.Text = chiffre1g
                Else
                    frm7.chiffre1.Text = chiffre1g
                    frm7.chiffre2.Text = chiffre2d
                End If
                frm7.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The factor order is random. Randomize reseeds from the system timer, and because
                ' Rnd lies in [0, 1), Int(2 * Rnd() + 1) is 1 or 2; for example, Rnd 0.7 gives
                ' Int(2.4) = 2, which swaps the factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    frm7.chiffre1.Text = chiffre2d
                    frm7.chiffre2.Text = chiffre1g
                Else
                    frm7.chiffre1.Text = chiffre1g
                    frm7.chiffre2.Text = chiffre2d
                End If
                frm7.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    frm7.chiffre1.Text = chiffre2d
                    frm7.chiffre2.Text = chiffre1g
                Else
                    frm7.chiffre1.Text = chiffre1g
                    frm7.chiffre2.Text = chiffre2d
                End If
                frm7.signe1.Text = ":"
            End If

            ' Row two pairs the right neighbour's g number with this piece's d number, using the
            ' same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    frm7.chiffre3.Text = chiffre3g
                    frm7.chiffre4.Text = chiffre1d
                    frm7.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm7.chiffre3.Text = chiffre3g
                        frm7.chiffre4.Text = chiffre1d
                    Else
                        frm7.chiffre3.Text = chiffre1d
                        frm7.chiffre4.Text = chiffre3g
                    End If
                    frm7.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm7.chiffre3.Text = chiffre3g
                        frm7.chiffre4.Text = chiffre1d
                    Else
                        frm7.chiffre3.Text = chiffre1d
                        frm7.chiffre4.Text = chiffre3g
                    End If
                    frm7.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm7.chiffre3.Text = chiffre3g
                        frm7.chiffre4.Text = chiffre1d
                    Else
                        frm7.chiffre3.Text = chiffre1d
                        frm7.chiffre4.Text = chiffre3g
                    End If
                    frm7.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the upper neighbour's b number with this piece's h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    frm7.chiffre5.Text = chiffre4b
                    frm7.chiffre6.Text = chiffre1h
                    frm7.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        frm7.chiffre5.Text = chiffre4b
                        frm7.chiffre6.Text = chiffre1h
                    Else
                        frm7.chiffre5.Text = chiffre1h
                        frm7.chiffre6.Text = chiffre4b
                    End If
                    frm7.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm7.chiffre5.Text = chiffre4b
                        frm7.chiffre6.Text = chiffre1h
                    Else
                        frm7.chiffre5.Text = chiffre1h
                        frm7.chiffre6.Text = chiffre4b
                    End If
                    frm7.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        frm7.chiffre5.Text = chiffre4b
                        frm7.chiffre6.Text = chiffre1h
                    Else
                        frm7.chiffre5.Text = chiffre1h
                        frm7.chiffre6.Text = chiffre4b
                    End If
                    frm7.signe3.Text = ":"
                End If
            End If

            ' Unused rows show "/" and their result box is disabled, so only filled rows can take
            ' an answer.
            If trd1 = 0 Then
                frm7.chiffre3.Text = "/"
                frm7.chiffre4.Text = "/"
                frm7.resultat2.Text = "/"
                frm7.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                frm7.chiffre5.Text = "/"
                frm7.chiffre6.Text = "/"
                frm7.resultat3.Text = "/"
                frm7.resultat3.Enabled = False
            End If

            ' With neither extra neighbour, total is disabled as well, leaving only row one to
            ' answer.
            If trd1 = 0 And trh1 = 0 Then
                frm7.total.Text = "/"
                frm7.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled number gets a prefix label made from
            ' nombrechiffre and " x". The m labels of rows without a neighbour are left as they
            ' are.
            If chiffremultiple = 1 Then
                frm7.m1.Text = nombrechiffre & " x"
                frm7.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    frm7.m3.Text = nombrechiffre & " x"
                    frm7.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    frm7.m5.Text = nombrechiffre & " x"
                    frm7.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' The second attempt is reached only when the first found no fit, because a clash there
        ' exits the handler. The piece is tried 30 pixels left of a placed piece, against that
        ' piece's g side, with colour 1 or 4 accepted.
        If trg1 = 0 Then


            '' triangle gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This is the same plus or minus 10 window, now around Left - 30.
                                ' With the placed piece at Left 100 and a drop at 65, the
                                ' difference is 65 - 70 = -5, so the piece snaps to Left 70.
                                If triangle35_4.Top - ctrl.Top <= 10 And triangle35_4.Top - ctrl.Top >= -10 And triangle35_4.Left - (ctrl.Left - 30) <= 10 And triangle35_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle35_4.Top = ctrl.Top
                                        triangle35_4.Left = ctrl.Left - 30

                                        triangle35_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left

                                        Exit Sub
                                    End If

                                End If


                            End If
                        End If
                    Next ctrl

                Next b

            Next a

            '''triangle 2 droite
            If trg2 = 1 Then

                ' The second neighbour for this attempt sits exactly 30 pixels to the left at the
                ' same Top, meeting this piece through its d side, with colour 3 or 4 accepted. It
                ' fills chiffre3d and trd2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_4.Left - 30 = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left

                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            '''triangle 2 haut
            If trg2 = 1 Then
                ' The upper-neighbour check is identical to the one in the first attempt and fills
                ' the same chiffre4b, this time with trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle35_4.Top - 53 = ctrl3.Top And triangle35_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left

                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            '3eme test triangle hypo
            For h = 1 To 61
                ' This is the same overlap refusal as after the first attempt, repeated because
                ' this attempt may have moved the piece.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                    triangle35_4.Enabled = True
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    triangle35_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h



            '''''''''operation


            If trg2 = 1 Then
                Dim frm7 As New calculseul
                frm7.Show()
                ' Row one pairs the placed piece's g number with 1d, row two pairs the left
                ' neighbour's d number with 1g, and row three is as in the first attempt.
                If operation = 1 Then
                    frm7.chiffre1.Text = chiffre2g
                    frm7.chiffre2.Text = chiffre1d
                    frm7.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        frm7.chiffre1.Text = chiffre2g
                        frm7.chiffre2.Text = chiffre1d
                    Else
                        frm7.chiffre1.Text = chiffre1d
                        frm7.chiffre2.Text = chiffre2g
                    End If
                    frm7.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm7.chiffre1.Text = chiffre2g
                        frm7.chiffre2.Text = chiffre1d
                    Else
                        frm7.chiffre1.Text = chiffre1d
                        frm7.chiffre2.Text = chiffre2g
                    End If
                    frm7.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm7.chiffre1.Text = chiffre2g
                        frm7.chiffre2.Text = chiffre1d
                    Else
                        frm7.chiffre1.Text = chiffre1d
                        frm7.chiffre2.Text = chiffre2g
                    End If
                    frm7.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        frm7.chiffre3.Text = chiffre3d
                        frm7.chiffre4.Text = chiffre1g
                        frm7.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm7.chiffre3.Text = chiffre3d
                            frm7.chiffre4.Text = chiffre1g
                        Else
                            frm7.chiffre3.Text = chiffre1g
                            frm7.chiffre4.Text = chiffre3d
                        End If
                        frm7.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm7.chiffre3.Text = chiffre3d
                            frm7.chiffre4.Text = chiffre1g
                        Else
                            frm7.chiffre3.Text = chiffre1g
                            frm7.chiffre4.Text = chiffre3d
                        End If
                        frm7.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm7.chiffre3.Text = chiffre3d
                            frm7.chiffre4.Text = chiffre1g
                        Else
                            frm7.chiffre3.Text = chiffre1g
                            frm7.chiffre4.Text = chiffre3d
                        End If
                        frm7.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        frm7.chiffre5.Text = chiffre4b
                        frm7.chiffre6.Text = chiffre1h
                        frm7.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            frm7.chiffre5.Text = chiffre4b
                            frm7.chiffre6.Text = chiffre1h
                        Else
                            frm7.chiffre5.Text = chiffre1h
                            frm7.chiffre6.Text = chiffre4b
                        End If
                        frm7.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm7.chiffre5.Text = chiffre4b
                            frm7.chiffre6.Text = chiffre1h
                        Else
                            frm7.chiffre5.Text = chiffre1h
                            frm7.chiffre6.Text = chiffre4b
                        End If
                        frm7.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            frm7.chiffre5.Text = chiffre4b
                            frm7.chiffre6.Text = chiffre1h
                        Else
                            frm7.chiffre5.Text = chiffre1h
                            frm7.chiffre6.Text = chiffre4b
                        End If
                        frm7.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    frm7.chiffre3.Text = "/"
                    frm7.chiffre4.Text = "/"
                    frm7.resultat2.Text = "/"
                    frm7.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    frm7.chiffre5.Text = "/"
                    frm7.chiffre6.Text = "/"
                    frm7.resultat3.Text = "/"
                    frm7.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    frm7.total.Text = "/"
                    frm7.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    frm7.m1.Text = nombrechiffre & " x"
                    frm7.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        frm7.m3.Text = nombrechiffre & " x"
                        frm7.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        frm7.m5.Text = nombrechiffre & " x"
                        frm7.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' The third attempt is reached only when neither side fit. The piece is tried directly
        ' under a placed piece, meeting its b side, with colour 2 or 4 accepted.
        If trg1 = 0 And trg2 = 0 Then

            '' triangle gauche 3eme
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is plus or minus 10 around the spot 53 pixels below
                                ' the placed piece at the same Left. With the placed piece at Top
                                ' 200, Left 100 and a drop at Top 258, Left 96, the checks give
                                ' 258 - 200 - 53 = 5 and -4, so the piece snaps to Top 253, Left
                                ' 100.
                                If triangle35_4.Top - ctrl.Top - 53 <= 10 And triangle35_4.Top - ctrl.Top - 53 >= -10 And triangle35_4.Left - ctrl.Left <= 10 And triangle35_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle35_4.Top = ctrl.Top + 53
                                        triangle35_4.Left = ctrl.Left

                                        triangle35_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle35_4.Top = triangle35_1.Top
                                        triangle35_4.Left = triangle35_1.Left

                                        Exit Sub
                                    End If

                                End If


                            End If
                        End If
                    Next ctrl

                Next b

            Next a


            '''triangle 3 droit

            If trg3 = 1 Then
                ' This looks for a left neighbour at exactly Left - 30 and the same Top, with its
                ' d side colour 3 or 4. It fills chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_4.Left - 30 = ctrl2.Left And triangle35_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left

                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            '''triangle 3 gauche
            If trg3 = 1 Then
                ' This looks for a right neighbour at exactly Left + 30 with its g side colour 1
                ' or 4. It fills chiffre4g and trh3, so in this attempt row three holds the right
                ' neighbour rather than an upper one.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_4.Left + 30 = ctrl3.Left And triangle35_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle35_4.Top = triangle35_1.Top
                                            triangle35_4.Left = triangle35_1.Left

                                            triangle35_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ''''''triangle 3 hypo
            For h = 1 To 61
                ' The overlap refusal is repeated for the position set by the third attempt.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle35_4.Top = ctrl4.Top And triangle35_4.Left = ctrl4.Left And ctrl4.Name <> "triangle35_4" Then
                                    triangle35_4.Enabled = True
                                    triangle35_4.Top = triangle35_1.Top
                                    triangle35_4.Left = triangle35_1.Left
                                    triangle35_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' Row one pairs the upper piece's b number with 1h, row two pairs the left neighbour's
            ' d number with 1g, and row three pairs the right neighbour's g number with 1d.
            If trg3 = 1 Then
                Dim frm7 As New calculseul
                frm7.Show()

                If operation = 1 Then
                    frm7.chiffre1.Text = chiffre2b
                    frm7.chiffre2.Text = chiffre1h
                    frm7.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        frm7.chiffre1.Text = chiffre2b
                        frm7.chiffre2.Text = chiffre1h
                    Else
                        frm7.chiffre1.Text = chiffre1h
                        frm7.chiffre2.Text = chiffre2b
                    End If
                    frm7.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        frm7.chiffre1.Text = chiffre2b
                        frm7.chiffre2.Text = chiffre1h
                    Else
                        frm7.chiffre1.Text = chiffre1h
                        frm7.chiffre2.Text = chiffre2b
                    End If
                    frm7.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        frm7.chiffre1.Text = chiffre2b
                        frm7.chiffre2.Text = chiffre1h
                    Else
                        frm7.chiffre1.Text = chiffre1h
                        frm7.chiffre2.Text = chiffre2b
                    End If
                    frm7.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        frm7.chiffre3.Text = chiffre3d
                        frm7.chiffre4.Text = chiffre1g
                        frm7.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            frm7.chiffre3.Text = chiffre3d
                            frm7.chiffre4.Text = chiffre1g
                        Else
                            frm7.chiffre3.Text = chiffre1g
                            frm7.chiffre4.Text = chiffre3d
                        End If
                        frm7.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm7.chiffre3.Text = chiffre3d
                            frm7.chiffre4.Text = chiffre1g
                        Else
                            frm7.chiffre3.Text = chiffre1g
                            frm7.chiffre4.Text = chiffre3d
                        End If
                        frm7.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            frm7.chiffre3.Text = chiffre3d
                            frm7.chiffre4.Text = chiffre1g
                        Else
                            frm7.chiffre3.Text = chiffre1g
                            frm7.chiffre4.Text = chiffre3d
                        End If
                        frm7.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        frm7.chiffre5.Text = chiffre4g
                        frm7.chiffre6.Text = chiffre1d
                        frm7.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            frm7.chiffre5.Text = chiffre4g
                            frm7.chiffre6.Text = chiffre1d
                        Else
                            frm7.chiffre5.Text = chiffre1d
                            frm7.chiffre6.Text = chiffre4g
                        End If
                        frm7.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            frm7.chiffre5.Text = chiffre4g
                            frm7.chiffre6.Text = chiffre1d
                        Else
                            frm7.chiffre5.Text = chiffre1d
                            frm7.chiffre6.Text = chiffre4g
                        End If
                        frm7.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            frm7.chiffre5.Text = chiffre4g
                            frm7.chiffre6.Text = chiffre1d
                        Else
                            frm7.chiffre5.Text = chiffre1d
                            frm7.chiffre6.Text = chiffre4g
                        End If
                        frm7.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    frm7.chiffre3.Text = "/"
                    frm7.chiffre4.Text = "/"
                    frm7.resultat2.Text = "/"
                    frm7.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    frm7.chiffre5.Text = "/"
                    frm7.chiffre6.Text = "/"
                    frm7.resultat3.Text = "/"
                    frm7.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    frm7.total.Text = "/"
                    frm7.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    frm7.m1.Text = nombrechiffre & " x"
                    frm7.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        frm7.m3.Text = nombrechiffre & " x"
                        frm7.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        frm7.m5.Text = nombrechiffre & " x"
                        frm7.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No attempt snapped, because nothing was in range or the piece was too low, so it returns
        ' to triangle35_1's position. Clashes never reach this line because they exit early.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_4.Top = triangle35_1.Top
            triangle35_4.Left = triangle35_1.Left
        End If

        ' compteurtriangle counts successful drops, and its value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
