' Handles the release of the draggable piece triangle15_6 on Panel1. It tries to snap the piece
' next to a piece that is already placed, checks that the touching edges have accepted colour
' values, and then opens a calculseul window with one arithmetic exercise for each touching edge.
' Three anchoring attempts run in order, and each runs only when the earlier ones matched nothing:
' a placed piece to the left, a placed piece to the right, then a placed piece above. A placed
' piece is recognised by Enabled = False. The colour and number of each neighbouring edge are
' obtained by putting a key in couleur1 or chiffre, calling couleur_triangle or chiffrage, and
' reading couleur or chiffred, chiffreg or chiffreb. A rejection sends the piece back to the
' position of triangle15_1, and a successful anchor raises the piece counter by one.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. The button codes follow the usual VB convention:
    ''' 1 is the left button and 2 is the right button.
    ''' </summary>
    Private Sub triangle15_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_6.MouseUpEvent
        ' There is an Exit Sub after a right-button release, so the placement checks below do not
        ' run for that button.
        If e.button = 2 Then
            ' A right release swaps this piece for triangle15_1. BringToFront keeps triangle15_1
            ' from being hidden under neighbouring pictures. The position, the flags and the
            ' counter stay unchanged.
            triangle15_6.Visible = False
            triangle15_1.Visible = True
            triangle15_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A code other than 1 or 2 leaves it as it was but
        ' still runs all the placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' calcul2 serves the left anchor and calcul3 the right anchor. The anchor above declares
        ' its own calcul1 further down. Only the window for the anchor that matched is ever
        ' created.
        Dim calcul2, calcul3 As calculseul
        ' These flags are not declared in this method, so they keep their values between releases
        ' and must be reset here. trgN records that attempt N snapped the piece, and trdN and trhN
        ' record that its second and third neighbour were found. If stale values remained,
        ' exercise rows would be filled or the counter raised for a drop that did not earn them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own edge numbers. Each exercise row pairs one of them with the
        ' number read from the touching edge of a neighbour.
        chiffre1g = 4
        chiffre1d = 4
        chiffre1h = 5

        'première partie _______________________________________________________
        'triangle gauche
        'trg1 place le premier chiffre dans le triangle gauche
        For a = 1 To 61
            ' Only names with an odd second index (1, 3 or 5) in rows 1 to 61 are candidate
            ' anchors. The even indexes are examined only by the overlap guard further down.
            For b = 1 To 5 Step 2
                ' Mid(triangle, 9, 12) skips the eight letters of "triangle". So for triangle12_3
                ' the keys built below become coul12_3d, coul12_3g or coul12_3b.
                triangle = "triangle" & a & "_" & b

                'fonction détection triangle ok

                For Each ctrl In Panel1.Controls
                    ' Every control of Panel1 is compared by name. A generated name that matches
                    ' no control is simply skipped without error.
                    If ctrl.Name = triangle Then
                        ' Disabled marks a control as placed. The height test refuses anchoring
                        ' unless the piece's Top lies above socle1.Top minus one piece height. For
                        ' example, with socle1.Top = 500 and a height of 50 the piece needs a Top
                        ' below 450.
                        If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                            'fonction couleur du triangle
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'change rien
                            ' couleur_triangle runs for every placed candidate, before the
                            ' distance test. Only the couleur produced for a candidate that passes
                            ' the test is ever used, because the test comes immediately after the
                            ' call.
                            couleur_triangle()

                            ' This is a tolerance snap: the drop must lie within 10 pixels, in
                            ' both directions, of the spot 30 pixels right of the candidate. With
                            ' the candidate at Left 100, Top 200, a drop at Left 135, Top 195
                            ' gives 5 and -5 and is accepted. A drop at Left 141 gives 11 and is
                            ' refused.
                            If triangle15_6.Top - ctrl.Top <= 10 And triangle15_6.Top - ctrl.Top >= -10 And triangle15_6.Left - (ctrl.Left + 30) <= 10 And triangle15_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only colour values 1 and 4 are accepted. Any other
                                ' value rejects the drop at once.
                                If couleur = 1 Or couleur = 4 Then
                                    'fonction chiffrage ok
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'change rien
                                    ' The neighbour's edge number is read from chiffred right
                                    ' after the call and kept in chiffre2d before another call can
                                    ' change it.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters, because the later
                                    ' neighbour and overlap searches compare positions with = and
                                    ' no tolerance.
                                    triangle15_6.Top = ctrl.Top
                                    triangle15_6.Left = ctrl.Left + 30
                                    ' Enabled = False is the same placed marker that the searches
                                    ' in this method look for in other controls.
                                    triangle15_6.Enabled = False


                                    trg1 = 1
                                Else
                                    ' A candidate that is close enough but has a wrong colour
                                    ' sends the piece back to triangle15_1's spot. The handler
                                    ' ends at the first such candidate, even if a later candidate
                                    ' in the scan would have fitted. The piece was never disabled
                                    ' on this path, so it needs no re-enabling.
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    Exit Sub 'ok, retourne à sa place initiale
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        'triangle droit
        If trg1 = 1 Then
            ' Runs only after a left anchor snapped the piece, so its coordinates now sit exactly
            ' on the grid.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    ' Searches for a second placed piece exactly 30 pixels right of the snapped
                    ' piece, using keys that end in g.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                'fonction couleur du triangle
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'change rien
                                couleur_triangle()
                                ' There is no tolerance here. For a piece snapped at Left 130, the
                                ' neighbour must be at Left 160 and at the same Top.
                                If triangle15_6.Left + 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                    ' On this side only colour values 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        'fonction chiffrage ok
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'change rien
                                        chiffrage()
                                        ' chiffre3g holds this neighbour's number for the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' This rejection comes after the anchor has already
                                        ' snapped and disabled the piece, so Enabled is restored
                                        ' along with the position. trg1 stays 1, but Exit Sub
                                        ' skips both the window and the counter.
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        triangle15_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        'triangle bas
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    ' Looks for a placed piece exactly 53 pixels above the snapped piece (a Top
                    ' smaller by 53) at the same Left.
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                'fonction couleur du triangle
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'change rien
                                couleur_triangle()

                                ' For example, a piece snapped at Top 253, Left 130 matches a
                                ' neighbour at Top 200, Left 130.
                                If triangle15_6.Top - 53 = ctrl3.Top And triangle15_6.Left = ctrl3.Left Then
                                    ' Only colour values 3 and 4 are accepted. The number is
                                    ' stored in chiffre4b, and the window shows it only when trh1
                                    ' is 1, so an old chiffre4b from an earlier drop is otherwise
                                    ' unused.
                                    If couleur = 3 Or couleur = 4 Then
                                        'fonction chiffrage ok
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'change rien
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This is the same rollback as for a rejected right
                                        ' neighbour: back to triangle15_1's position and enabled
                                        ' again.
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        triangle15_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard. It runs whether or not the anchor matched and scans the even-indexed
        ' names, skipping triangle15_6 itself by name. A disabled control at exactly the same Top
        ' and Left means the spot is taken. In that case the piece goes back and is enabled, with
        ' no window and no counter change.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then

                                triangle15_6.Enabled = True
                                triangle15_6.Top = triangle15_1.Top
                                triangle15_6.Left = triangle15_1.Left
                                triangle15_6.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise window for the left anchor. Rows are first filled from the numbers
        ' collected above, and rows without a neighbour are blanked afterwards.
        If trg1 = 1 Then

            ' A new calculseul is created on each successful drop. Windows from earlier drops are
            ' not closed here.
            calcul2 = New calculseul() 'fonction pour afficher le calcul correct
            calcul2.Show()


            ' operation selects the sign for all three rows: 1 gives +, 2 gives -, 3 gives x and 4
            ' gives :. Any other value leaves this row's numbers and sign as the window created
            ' them.
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the value that compares greater first. For example,
                ' with chiffre2d = 3 and chiffre1g = 4 the test 3 > 4 fails, so the row reads 4 -
                ' 3.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If

                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd from the system timer. Because Rnd lies in [0, 1), Int(2 *
                ' Rnd() + 1) is always 1 or 2: Rnd = 0.3 gives Int(1.6) = 1 and Rnd = 0.7 gives
                ' Int(2.4) = 2. Each order therefore appears about half the time.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If

                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If

                calcul2.signe1.Text = ":"
            End If



            ' The second row is filled only when a right neighbour was found. It pairs chiffre3g
            ' with the piece's chiffre1d, using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then

                    ' For addition the neighbour's number always comes first.
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d

                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If

                    calcul2.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If

                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If

                    calcul2.signe2.Text = ":"
                End If

            End If

            ' The third row pairs the number of the piece above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A missing neighbour turns its row into slashes and disables its answer box, so only
            ' rows with a real touching edge can be answered.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If
            ' When only the anchor row is present, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every shown operand label gets a multiplier prefix; for
            ' example, nombrechiffre = 3 gives "3 x". The labels of rows without a neighbour are
            ' left untouched.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        'deuxieme partie __________________________________________________________________________________________________________________________________________________________________________
        'trg2 - 2eme triangle à gauche
        If trg1 = 0 Then
            ' The second attempt runs only when the left anchor failed, so at most one of trg1,
            ' trg2 and trg3 can end up as 1.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same placed and height conditions as in the first attempt.
                            If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                                'fonction couleur du triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'change rien
                                couleur_triangle()

                                ' The target spot is 30 pixels left of the candidate, which means
                                ' the candidate sits to the right of the piece. For a candidate at
                                ' Left 200, Top 100, drops with Left from 160 to 180 and Top from
                                ' 90 to 110 are accepted.
                                If triangle15_6.Top - ctrl.Top <= 10 And triangle15_6.Top - ctrl.Top >= -10 And triangle15_6.Left - (ctrl.Left - 30) <= 10 And triangle15_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        'fonction chiffrage ok
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'change rien
                                        chiffrage()

                                        ' chiffre2g is paired with chiffre1d in the first row of
                                        ' this window.
                                        chiffre2g = chiffreg
                                        triangle15_6.Top = ctrl.Top
                                        triangle15_6.Left = ctrl.Left - 30
                                        triangle15_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only in this attempt. This method
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        Exit Sub 'ok retourne à sa place initiale 
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            'triangle droit
            If trg2 = 1 Then
                ' Looks for a second placed piece exactly 30 pixels left of the snapped piece,
                ' with keys ending in d and colour values 1 or 4. Its number goes into chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    'fonction couleur du triangle
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'change rien
                                    couleur_triangle()
                                    If triangle15_6.Left - 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'fonction chiffrage ok
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'change rien
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            ' Same rollback as in the first attempt: the position
                                            ' returns to triangle15_1 and the piece is enabled
                                            ' again.
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'triangle bas
            If trg2 = 1 Then
                ' Same check above the piece as in the first attempt, again storing the number in
                ' chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    'fonction couleur du triangle
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'change rien
                                    couleur_triangle()

                                    If triangle15_6.Top - 53 = ctrl3.Top And triangle15_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            'fonction chiffrage ok
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'change rien
                                            chiffrage()


                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard runs again, because this attempt may have moved the piece to a new
            ' snapped spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then

                                    triangle15_6.Enabled = True
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    triangle15_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the right anchor. Its row pairs are chiffre2g with chiffre1d, chiffre3d
            ' with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                calcul3 = New calculseul() 'fonction pour afficher le calcul correct
                calcul3.Show()


                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2g
                    calcul3.chiffre2.Text = chiffre1d

                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' As in the first window, subtraction and division show the value that
                    ' compares greater first.
                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g

                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul3.chiffre1.Text = chiffre2g
                        calcul3.chiffre2.Text = chiffre1d
                    Else
                        calcul3.chiffre1.Text = chiffre1d
                        calcul3.chiffre2.Text = chiffre2g
                    End If

                    calcul3.signe1.Text = ":"
                End If

                ' The second row appears only when a neighbour was found left of the snapped
                ' piece.
                If trd2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The third row appears only when a neighbour was found above the snapped piece.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h

                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If

                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul3.chiffre5.Text = chiffre4b
                            calcul3.chiffre6.Text = chiffre1h
                        Else
                            calcul3.chiffre5.Text = chiffre1h
                            calcul3.chiffre6.Text = chiffre4b
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and their boxes disabled, exactly as in the
                ' first window.
                If trd2 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' Multiplier prefixes follow the same rule as in the first window.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'troisieme partie ______________________________________________________________________________________________________________________________________________________________________________
        'trg3 - 3eme triangle à gauche
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only if neither side anchor matched. It tries to place the
            ' piece directly below a placed piece.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - triangle1_1.Height Then
                                'fonction couleur du triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'change rien
                                couleur_triangle()

                                ' The target is 53 pixels below the candidate at the same Left,
                                ' with 10 pixels of tolerance. For a candidate at Top 100, Left
                                ' 200 and a drop at Top 158, Left 205, the tests give 158 - 100 -
                                ' 53 = 5 and 5, so the piece snaps to Top 153, Left 200.
                                If triangle15_6.Top - ctrl.Top - 53 <= 10 And triangle15_6.Top - ctrl.Top - 53 >= -10 And triangle15_6.Left - ctrl.Left <= 10 And triangle15_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        'fonction chiffrage ok
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'change rien
                                        chiffrage()


                                        ' chiffre2b is paired with chiffre1h in the first row.
                                        chiffre2b = chiffreb
                                        triangle15_6.Top = ctrl.Top + 53
                                        triangle15_6.Left = ctrl.Left
                                        triangle15_6.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        Exit Sub 'ok retourne à sa place initiale 
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            'triangle droit
            If trg3 = 1 Then
                ' With the piece sitting below its anchor, a placed piece exactly 30 pixels to its
                ' left is checked, using keys ending in d and colour values 1 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    'fonction couleur du triangle
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'change rien
                                    couleur_triangle()
                                    If triangle15_6.Left - 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'fonction chiffrage ok
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'change rien
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'triangle bas
            If trg3 = 1 Then
                ' This search looks exactly 30 pixels to the right at the same Top, using keys
                ' ending in g and colour values 2 or 4. It stores the number in chiffre4g.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    'fonction couleur du triangle
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'change rien
                                    couleur_triangle()

                                    If triangle15_6.Left + 30 = ctrl3.Left And triangle15_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'fonction chiffrage ok
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'change rien
                                            chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the spot the third attempt snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then
                                    triangle15_6.Enabled = True
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    triangle15_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the anchor above. Its third row pairs chiffre4g with chiffre1d, while the
            ' second row pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                ' Unlike calcul2 and calcul3, calcul1 is local to this block.
                Dim calcul1 As New calculseul() 'fonction pour afficher le calcul correct
                calcul1.Show()


                If operation = 1 Then

                    ' The first row puts the anchor's number, chiffre2b, against the piece's
                    ' chiffre1h.
                    calcul1.chiffre1.Text = chiffre2b
                    calcul1.chiffre2.Text = chiffre1h

                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul1.chiffre1.Text = chiffre2b
                        calcul1.chiffre2.Text = chiffre1h
                    Else
                        calcul1.chiffre1.Text = chiffre1h
                        calcul1.chiffre2.Text = chiffre2b
                    End If

                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2b
                        calcul1.chiffre2.Text = chiffre1h
                    Else
                        calcul1.chiffre1.Text = chiffre1h
                        calcul1.chiffre2.Text = chiffre2b
                    End If

                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul1.chiffre1.Text = chiffre2b
                        calcul1.chiffre2.Text = chiffre1h
                    Else
                        calcul1.chiffre1.Text = chiffre1h
                        calcul1.chiffre2.Text = chiffre2b
                    End If
                    calcul1.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g

                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If

                        calcul1.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Addition puts the right-hand neighbour's number first.
                        calcul1.chiffre5.Text = chiffre4g
                        calcul1.chiffre6.Text = chiffre1d
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If
                'trd3 est à 0
                If trd3 = 0 Then
                    ' Rows without a neighbour are blanked the same way as in the other two
                    ' windows.
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                'trh3 est à 0 
                If trh3 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If

                'trd3 = 0 et trh3 = 0 
                If trd3 = 0 And trh3 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                'multiplication
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt found an anchor, so the piece goes back to triangle15_1's spot. It is still
        ' enabled here, because only a successful anchor disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_6.Top = triangle15_1.Top
            triangle15_6.Left = triangle15_1.Left
        End If

        ' At most one attempt can succeed per release, so the counter rises by exactly one. Every
        ' rejection exits earlier and never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
