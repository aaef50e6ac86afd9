' Handles the mouse release over the draggable tile triangle6_6 and decides whether it can lock
' next to a tile already placed on Panel1. Three placements are tried in order, and each runs only
' if the earlier ones did not lock: to the right of a placed tile, to its left, then below it,
' each within 10 pixels of the target spot. After a lock, exact-position checks look for the other
' placed neighbours. Each check sets couleur1 or chiffre first, then calls couleur_triangle or
' chiffrage, and reads couleur or chiffred, chiffreg and chiffreb back afterwards. A rejected
' colour sends the tile back to triangle6_1's position and ends the handler; an accepted lock
' opens a calculseul form filled with number pairs and raises the placed-tile counter.
Imports System.Math

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the tile. Button 2 is handled on its own and returns at
    ''' once. Any other button value goes through the whole placement logic, including values other
    ''' than 1, which skip only the _mouseDown reset.
    ''' </summary>
    Private Sub triangle6_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_6.MouseUpEvent

        ' Button 2 swaps this tile for triangle6_1 and brings that one to the front. The rest of the
        ' handler does not run after a right release.
        If e.button = 2 Then
            triangle6_6.Visible = False
            ' triangle6_1's Top and Left are also the home spot that every rejection below moves
            ' triangle6_6 back to.
            triangle6_1.Visible = True
            triangle6_1.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then

            ' Only a release of button 1 clears the drag flag; the placement tests below still run
            ' whatever the button was, apart from 2.
            Me._mouseDown = False
        End If

        ' Every success flag starts at 0 on each release, so values left from an earlier drop
        ' cannot open a form or count a tile. The trg flags record which of the three placements
        ' locked; the trd and trh flags record whether a second and a third neighbour were found
        ' for that lock.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own three values. Each is paired with the value read from the neighbour it
        ' touches; for example, after a lock to the right of a placed tile, chiffre1g goes with
        ' chiffre2d in the form's first row.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1h = 8

        '########################################################## TRIANGLE 1 ########################################
        For a = 1 To 61


            ' Walks the names triangle1_1 to triangle61_5 using only the odd second indexes 1, 3
            ' and 5, which gives 183 names. For each name it scans every control in Panel1 for a
            ' match, so only odd-index tiles can be lock targets.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A target must be disabled, which is how a locked tile is marked; this
                        ' tile disables itself when it locks. This tile's Top must also be above
                        ' socle1.Top minus one tile height, so drops low on the panel are never
                        ' snapped here.
                        If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid is 1-based and "triangle" has 8 characters, so the slice starts
                            ' just after it; a length of 12 takes whatever remains. For
                            ' triangle12_3 the slice is 12_3 and couleur1 becomes coul12_3d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur_triangle must
                            ' run with couleur1 already set. The same set-then-call order is used
                            ' for chiffre and chiffrage below.
                            Call couleur_triangle()

                            ' The target spot is 30 to the right of the placed tile, with 10 of
                            ' tolerance on each axis. With ctrl at Top 100 and Left 200, a drop at
                            ' Top 107 and Left 236 gives 7 and 6, both in range, so the tile snaps
                            ' to Top 100 and Left 230.
                            If triangle6_6.Top - ctrl.Top <= 10 And (triangle6_6.Top - ctrl.Top >= -10) And (triangle6_6.Left - (ctrl.Left + 30) <= 10 And triangle6_6.Left - (ctrl.Left + 30) >= -10) Then    'TRIANGLE 1

                                ' Here couleur 2 or 4 accepts the lock. Value 4 passes every
                                ' colour test in this handler, while 1, 2 and 3 each pass only
                                ' their own test.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffred is read after chiffrage has run with chiffre set,
                                    ' and is kept as chiffre2d for the first row of the form.
                                    chiffre2d = chiffred

                                    ' The exact snap matters: the neighbour checks below compare
                                    ' positions with =, so they only match once the tile sits on
                                    ' the grid. Setting Enabled to False marks the tile as placed,
                                    ' the same mark this scan looks for on other tiles.
                                    triangle6_6.Top = ctrl.Top
                                    triangle6_6.Left = ctrl.Left + 30
                                    triangle6_6.Enabled = False

                                    ' The scan keeps going after a lock, and the remaining names
                                    ' are then tested against the snapped position.
                                    trg1 = 1

                                Else

                                    ' A rejected colour sends the tile home and ends the handler
                                    ' here. No later placement is tried, no form opens and the
                                    ' counter is not raised.
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b

        Next a
        ' This runs only after a lock to the right. It looks for a placed tile exactly 30 to this
        ' tile's right on the same row and tests that tile's value with the g suffix.
        If trg1 = 1 Then
            For c = 1 To 61


                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()


                                ' There is no tolerance here: after a lock at Left 230, a tile at
                                ' Left 260 and the same Top matches, while one at Left 259 does
                                ' not.
                                If triangle6_6.Left + 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then

                                    ' Colours 1 and 4 pass. On rejection the tile is enabled
                                    ' again, because the lock above disabled it, and then it is
                                    ' sent home.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre3g = chiffreg
                                        ' trd1 tells the form to fill its second row from
                                        ' chiffre3g and chiffre1d.
                                        trd1 = 1
                                    Else
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        triangle6_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d

            Next c
        End If


        'TRIANGLE 2

        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                ' This looks for a placed tile exactly 53 above this one in the
                                ' same column, using the b suffix. Colours 3 and 4 pass, and the
                                ' value is kept as chiffre4b for the third row.
                                If triangle6_6.Top - 53 = ctrl3.Top And triangle6_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        triangle6_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f

        End If

        ' Collision check on even-index tiles (2, 4 and 6). If another placed one sits at exactly
        ' this tile's Top and Left, the tile goes home and the handler ends. triangle6_6 is
        ' excluded by name because it is itself an even-index tile and is disabled after a lock.
        ' This check runs even when no lock happened.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle6_6") Then
                                triangle6_6.Enabled = True
                                triangle6_6.Top = triangle6_1.Top
                                triangle6_6.Left = triangle6_1.Left
                                triangle6_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next ctrl4
            Next i
        Next h
        'VALEUR 1


        If trg1 = 1 Then
            ' A new calculseul form is created and shown for this lock. Its boxes are filled after
            ' Show, on a form that is already displayed.
            Dim calculseul = New calculseul()
            calculseul.Show()

            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves the first row's operands and sign unset by this handler.
            If operation = 1 Then

                'addition
                calculseul.chiffre1.Text = chiffre2d

                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                'soustraction

                If chiffre2d > chiffre1g Then
                    ' For - the larger value goes first. With chiffre2d 3 and chiffre1g 8 the test
                    ' fails, so the row reads 8 - 3. On a tie the Else branch runs, and it shows
                    ' the same two values.
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g

                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                'multiplication

                Randomize()

                ' Rnd returns at least 0 and less than 1, so Int(2 * Rnd() + 1) is 1 or 2. A Rnd
                ' of 0.3 gives 1.6 and then 1; a Rnd of 0.7 gives 2.4 and then 2. The order of the
                ' two factors is therefore random, and Randomize reseeds before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d

                    calculseul.chiffre2.Text = chiffre1g
                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If

                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                'division
                If chiffre2d > chiffre1g Then
                    ' For : the larger value goes first, the same ordering rule used for -.
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g

                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = ":"

            End If

            ' The second row follows the same rules as the first. It pairs the right-hand
            ' neighbour's chiffre3g with this tile's chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    'addition
                    calculseul.chiffre3.Text = chiffre3g

                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    'soustraction

                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d

                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If

                    calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    'multiplication

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g

                        calculseul.chiffre4.Text = chiffre1d
                    Else

                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g

                    End If

                    calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    'division
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d

                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If

                    calculseul.signe2.Text = ":"

                End If
            End If
            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h, again with the
            ' same ordering rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    'addition
                    calculseul.chiffre5.Text = chiffre4b

                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    'soustraction

                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h

                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If

                    calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    'multiplication

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b

                        calculseul.chiffre6.Text = chiffre1h
                    Else

                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b

                    End If

                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    'division
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h

                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If

                    calculseul.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows / in both operands and in its result, and its result
            ' box is disabled.
            If trd1 = 0 Then

                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, so a lock with one extra
            ' neighbour still has a total to fill.
            If trd1 = 0 And trh1 = 0 Then

                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a filled row gets a label of
            ' nombrechiffre followed by " x". Rows left as / get no label.
            If chiffremultiple = 1 Then

                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'VALEUR 2

        If trg1 = 0 Then
            ' This is tried only when the right-hand lock did not happen. The target spot is now
            ' 30 to the left of a placed odd-index tile, with the same 10 of tolerance. The placed
            ' tile's g-suffixed colour must be 1 or 4.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' With ctrl at Top 100 and Left 200 the spot is Left 170, so a
                                ' drop at Top 95 and Left 163 gives -5 and -7. Both are in range,
                                ' and the tile snaps to Top 100 and Left 170.
                                If triangle6_6.Top - ctrl.Top <= 10 And triangle6_6.Top - ctrl.Top >= -10 And triangle6_6.Left - (ctrl.Left - 30) <= 10 And triangle6_6.Left - (ctrl.Left - 30) >= -10 Then    'TRIANGLE 1


                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_6.Top = ctrl.Top
                                        triangle6_6.Left = ctrl.Left - 30
                                        triangle6_6.Enabled = False

                                        trg2 = 1

                                        gauche = 1

                                    Else
                                        ' A rejection here also ends the handler, so the lock
                                        ' below a tile is never tried after it.
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            'TRIANGLE 1 DROIT PREMIERE LIGNE


            If trg2 = 1 Then
                For c = 1 To 61


                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' This mirrors the right-hand check of the first lock. It
                                    ' looks for a placed tile exactly 30 to this tile's left,
                                    ' whose d-suffixed colour must be 2 or 4. Its value becomes
                                    ' chiffre3d.
                                    If triangle6_6.Left - 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c
            End If
            'TRIANGLE 2


            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"


                                    Call couleur_triangle()

                                    ' The upper-neighbour check is the same as in the first lock
                                    ' and fills the same chiffre4b.
                                    If triangle6_6.Top - 53 = ctrl3.Top And triangle6_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            'TRIANGLE 3


            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle6_6") Then
                                    triangle6_6.Enabled = True
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    triangle6_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h

            ' The form for this lock pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. Each row follows the ordering rules of the first form.
            If trg2 = 1 Then

                Dim calculseul2 = New calculseul()
                calculseul2.Show()

                If operation = 1 Then

                    'addition
                    calculseul2.chiffre1.Text = chiffre2g

                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    'soustraction

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    'multiplication

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g

                        calculseul2.chiffre2.Text = chiffre1d
                    Else

                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If

                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    'division
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        'addition
                        calculseul2.chiffre3.Text = chiffre3d

                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        'soustraction

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g

                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        'multiplication

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d

                            calculseul2.chiffre4.Text = chiffre1g
                        Else

                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If

                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        'division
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        'addition
                        calculseul2.chiffre5.Text = chiffre4b

                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        'soustraction

                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h

                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If

                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        'multiplication

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b

                            calculseul2.chiffre6.Text = chiffre1h
                        Else

                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b

                        End If

                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        'division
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
                ' Missing rows and the total are marked with / exactly as for the first lock.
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

                If chiffremultiple = 1 Then

                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        'VALEUR 3
        '###########################################################################################################################################################

        If trg1 = 0 And trg2 = 0 Then

            ' This is tried only when neither side lock happened. The target spot is 53 below a
            ' placed odd-index tile in the same column, with 10 of tolerance on both axes. The
            ' placed tile's b-suffixed colour must be 3 or 4.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"


                                Call couleur_triangle()


                                ' With ctrl at Top 100 and Left 200, a drop at Top 160 and Left
                                ' 195 gives 160 - 100 - 53 = 7 and -5. Both are in range, so the
                                ' tile snaps to Top 153 and Left 200.
                                If triangle6_6.Top - ctrl.Top - 53 <= 10 And triangle6_6.Top - ctrl.Top - 53 >= -10 And triangle6_6.Left - ctrl.Left <= 10 And triangle6_6.Left - ctrl.Left >= -10 Then    'TRIANGLE 1

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle6_6.Top = ctrl.Top + 53
                                        triangle6_6.Left = ctrl.Left
                                        triangle6_6.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle6_6.Top = triangle6_1.Top
                                        triangle6_6.Left = triangle6_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            'TRIANGLE 1 DROIT PREMIERE LIGNE


            If trg3 = 1 Then
                For c = 1 To 61


                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    Call couleur_triangle()

                                    ' Since this tile now sits below its target, no upper
                                    ' neighbour is checked. The tile 30 to the left (d suffix,
                                    ' colours 2 or 4) fills the second row.
                                    If triangle6_6.Left - 30 = ctrl2.Left And triangle6_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2

                    Next d
                Next c
            End If

            'TRIANGLE 2
            '########################################################################################################################################################
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"


                                    Call couleur_triangle()

                                    ' The tile 30 to the right (g suffix, colours 1 or 4) fills
                                    ' the third row. Its value is kept as chiffre4g and flagged by
                                    ' trh3.
                                    If triangle6_6.Left + 30 = ctrl3.Left And triangle6_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle6_6.Top = triangle6_1.Top
                                            triangle6_6.Left = triangle6_1.Left
                                            triangle6_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            'TRIANGLE 3

            For h = 1 To 61

                ' This is the same collision check as after the other two locks.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_6.Top = ctrl4.Top And triangle6_6.Left = ctrl4.Left And (Not ctrl4.Name = "triangle6_6") Then
                                    triangle6_6.Enabled = True
                                    triangle6_6.Top = triangle6_1.Top
                                    triangle6_6.Left = triangle6_1.Left
                                    triangle6_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next ctrl4
                Next i
            Next h

            ' Rows for this lock: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calculseul3 = New calculseul()
                calculseul3.Show()

                If operation = 1 Then

                    'addition
                    calculseul3.chiffre1.Text = chiffre2b

                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    'soustraction

                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h

                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If

                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    'multiplication

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b

                        calculseul3.chiffre2.Text = chiffre1h
                    Else

                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b

                    End If

                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    'division
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h

                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If

                    calculseul3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        'addition
                        calculseul3.chiffre3.Text = chiffre3d

                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        'soustraction

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        'multiplication

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d

                            calculseul3.chiffre4.Text = chiffre1g
                        Else

                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If

                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        'division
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        'addition
                        calculseul3.chiffre5.Text = chiffre4g

                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        'soustraction

                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d

                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If

                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        'multiplication

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g

                            calculseul3.chiffre6.Text = chiffre1d
                        Else

                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g

                        End If

                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        'division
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
                ' Missing rows and the total are marked with / as in the other two forms.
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

                If chiffremultiple = 1 Then

                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' When no lock happened, the tile is sent back to triangle6_1's spot. Every early exit has
        ' already moved it there, so this covers drops that were near no target, including drops
        ' that were not above socle1 minus one tile height.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_6.Top = triangle6_1.Top
            triangle6_6.Left = triangle6_1.Left

        End If

        ' compteurtriangle counts successful locks and compteur displays the count. A drop that
        ' locked and then failed a neighbour or collision check has already exited, so it is not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
