' Handles the drop of one puzzle piece, triangle7_6, on Panel1. It tries to snap the piece beside
' an already placed, disabled piece whose name ends in an odd index, checks the colour code of
' each touching edge, and sends the piece back to triangle7_1's position when a code does not
' match. Three placements are tried in turn: beside a neighbour on its left, beside one on its
' right, and under one 53 pixels higher. A later try runs only if the earlier ones found nothing.
' Lookups go through shared fields (couleur1 then couleur, chiffre then
' chiffred/chiffreg/chiffreb) around the routines couleur_triangle and chiffrage, so each key must
' be set just before its call. A successful placement opens a calculseul form with one to three
' number pairs for the current operation and raises the placement counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle7_6. The trg, trd and trh flags record which
    ''' neighbours were found. They are reset on every drop, so a previous drop's results never
    ''' carry into this one.
    ''' </summary>
    Private Sub triangle7_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_6.MouseUpEvent

        ' A right click swaps this piece for triangle7_1 and brings triangle7_1 to the front. The
        ' placement checks below do not run afterwards.
        If (e.button = vbRightButton) Then
            triangle7_6.Visible = False
            ' triangle7_1's position is also the home spot that every failed drop below returns
            ' this piece to.
            triangle7_1.Visible = True
            triangle7_1.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for the left button. Any button other than the right one
        ' still runs all the placement checks that follow.
        If (e.button = vbLeftButton) Then
            _mouseDown = False
        End If
        ' All nine flags start at 0 on each drop. Which of trg1, trg2 or trg3 ends up at 1 decides
        ' which form-filling block runs and whether the piece is sent home at the end.
        trg1 = 0   'position sur à gauche, on va verifier
        trd1 = 0   'position sur à droite
        trh1 = 0   'position en haut
        trg2 = 0   'position sur à gauche, on va verifier
        trd2 = 0   'position sur à droite
        trh2 = 0   'position en haut
        trg3 = 0   'position sur à gauche, on va verifier
        trd3 = 0   'position sur à droite
        trh3 = 0   'position en haut
        ' Fixed numbers of this piece's own edges, as the form blocks pair them. chiffre1g goes
        ' with a neighbour on the left, chiffre1d with one on the right, and chiffre1h with one 53
        ' px above.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 5
        ' First try: the piece sits to the right of a neighbour. Every name from triangle1_1 to
        ' triangle61_5 with an odd second index is compared against every control in Panel1. Names
        ' with no matching control simply produce no work.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 this builds triangle12_3.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed neighbours. The dragged piece must
                        ' also be higher than socle1's top by at least triangle1_1's height,
                        ' otherwise this pass cannot set trg1.
                        If Not ctrl.Enabled And triangle7_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The d suffix is the one used whenever
                            ' the neighbour lies to the left of this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 must hold the key before this call; couleur is what the
                            ' code tests afterwards.
                            couleur_triangle()
                            ' Snap tolerance of 10 px on both axes, measured against the
                            ' neighbour's Left plus 30. For a neighbour at Left 200 and Top 100, a
                            ' drop at Left 238 and Top 95 passes (differences 8 and -5), but Left
                            ' 241 does not.
                            If triangle7_6.Top - ctrl.Top <= 10 And triangle7_6.Top - ctrl.Top >= -10 And
                               triangle7_6.Left - (ctrl.Left + 30) <= 10 And triangle7_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Codes 2 and 4 are accepted for this edge. Any other code sends
                                ' the piece home and leaves the handler before any form or counter
                                ' update.
                                If couleur = 2 Or couleur = 4 Then 'test de la couleur du triangle

                                    ' chiffre gets the same key as couleur1. Because the suffix is
                                    ' d, the number found by chiffrage is taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()  'sous programme de recherche du chiffre
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates. The later neighbour checks
                                    ' and the overlap check rely on these because they compare
                                    ' with exact equality.
                                    triangle7_6.Top = ctrl.Top
                                    triangle7_6.Left = ctrl.Left + 30
                                    ' A disabled piece is what the overlap check below treats as
                                    ' occupying a spot.
                                    triangle7_6.Enabled = False 'desactive le triangle sur lequel il se trouve

                                    ' The scan keeps going after a match. Remaining controls are
                                    ' compared against the snapped position, so a later close
                                    ' neighbour with a wrong code can still send the piece back.
                                    trg1 = 1 'autorisation pour les autres triangles du cote gauche
                                Else
                                    ' Leaving here skips the overlap check, the form and the
                                    ' counter.
                                    triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                    triangle7_6.Left = triangle7_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b

        Next a

        '<<<<<<<<<<<<<<<verification du coté droit : triangle à gauche si le triangle à gauche <<<<<<<
        If trg1 = 1 Then
            ' Runs only after a left neighbour matched. It looks for a placed piece exactly 30 px
            ' to the right at the same Top; exact equality works because the piece is now snapped.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' The g suffix is used whenever the neighbour lies to the right of
                                ' this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle7_6.Left + 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 are accepted here. A mismatch undoes the snap,
                                    ' re-enables the piece and leaves, so the already found left
                                    ' match is discarded as well.
                                    If couleur = 1 Or couleur = 4 Then 'test de la couleur du triangle

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"  'sous programme de recherche du chiffre
                                        chiffrage()
                                        ' chiffre3g later fills the second pair of the form.
                                        chiffre3g = chiffreg

                                        ' trd1 decides whether the second pair is shown or
                                        ' replaced by slashes.
                                        trd1 = 1
                                    Else
                                        triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                        triangle7_6.Left = triangle7_1.Left
                                        triangle7_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        '<<<<<<<<<<<<<<<<<<<verification du coté droit : triangle à la base <<<<<<<<<<<<<<<<<<<<<<<<

        If trg1 = 1 Then
            ' Looks for a placed piece exactly 53 px higher at the same Left, keyed with b and
            ' accepting codes 3 and 4. trh1 then drives the third pair.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                If triangle7_6.Top - 53 = ctrl3.Top And triangle7_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then 'test de la couleur du triangle

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"  'sous programme de recherche du chiffre
                                        chiffrage()
                                        ' chiffre4b is written by both the first and second try,
                                        ' but they are exclusive, so only one of them sets it per
                                        ' drop.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                        triangle7_6.Left = triangle7_1.Left
                                        triangle7_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        '<<<<<<<<<<<<<<<<<<<<<<<vérifier que le triangle soit disponible pour un calcul >>>>>>>>>>>>>>>>>

        For h = 1 To 61 Step 1
            ' Rejects a spot that is already taken. Any disabled piece with an even second index
            ' (2, 4 or 6) at exactly the same Top and Left sends this piece home. This also runs
            ' when no neighbour matched, but then it can only trigger on an exact coordinate
            ' match.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test excludes this piece itself. After a snap it is
                            ' disabled and sits at its own coordinates, so without the exclusion
                            ' every snapped drop would be rejected.
                            If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then

                                triangle7_6.Enabled = True

                                triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                triangle7_6.Left = triangle7_1.Left
                                triangle7_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' One calculseul form is created per successful drop. The second and third tries run only
        ' when the earlier ones failed, so at most one form opens per drop.
        If trg1 = 1 Then   ' présentation des réponses
            Dim a1 As New calculseul
            a1.Show()

            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves chiffre1, chiffre2 and signe1 as the form created them.
            If operation = 1 Then
                a1.chiffre1.Text = chiffre2d
                a1.chiffre2.Text = chiffre1g
                a1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the expected answer is not
                ' negative. With chiffre2d 7 and chiffre1g 3 the form shows 7 - 3; with chiffre2d
                ' 1 it shows 3 - 1. Equal values take the Else branch, which displays the same
                ' thing.
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If

                a1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and the factor
                ' order is a coin toss. A draw of 0.3 gives 1 (neighbour first) and 0.8 gives 2
                ' (this piece first). Randomize without an argument reseeds from the system timer.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If

                a1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If

                a1.signe1.Text = ":"
            End If

            ' Second pair: the right-hand neighbour's chiffre3g against chiffre1d, with the same
            ' ordering rule for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    a1.chiffre3.Text = chiffre3g
                    a1.chiffre4.Text = chiffre1d
                    a1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If

                    a1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If

                    a1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If

                    a1.signe2.Text = ":"

                End If
            End If


            ' Third pair: the upper neighbour's chiffre4b against chiffre1h.
            If trh1 = 1 Then ' vérifier les résultats

                If operation = 1 Then
                    a1.chiffre5.Text = chiffre4b
                    a1.chiffre6.Text = chiffre1h
                    a1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If

                    a1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If

                    a1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                    Else
                        a1.chiffre5.Text = chiffre1h
                        a1.chiffre6.Text = chiffre4b
                    End If

                    a1.signe3.Text = ":"
                End If
            End If



            ' A pair with no neighbour is filled with slashes, and its result box is disabled so
            ' nothing can be typed there.
            If trd1 = 0 Then

                a1.chiffre3.Text = "/"
                a1.chiffre4.Text = "/"
                a1.resultat2.Text = "/"
                a1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                a1.chiffre5.Text = "/"
                a1.chiffre6.Text = "/"
                a1.resultat3.Text = "/"
                a1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra pairs are missing. With at least one
            ' extra pair it stays usable.
            If trd1 = 0 And trh1 = 0 Then

                a1.total.Text = "/"
                a1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown number gets nombrechiffre followed by x as a
            ' prefix. The first pair always gets it; the others only when their neighbour was
            ' found.
            If chiffremultiple = 1 Then
                a1.m1.Text = nombrechiffre & " x"
                a1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    a1.m3.Text = nombrechiffre & " x"
                    a1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    a1.m5.Text = nombrechiffre & " x"
                    a1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        '**********************************************
        'verification du triangle de gauche
        '     la trg1=0 si rien a donc pas trg1=1
        'première condition pour le droite
        If trg1 = 0 Then

            '<<<<<<<<<<<<<<<verification du coté gauche : triangle à droite>>>>>>>>>>>>>>>>>>>>>>

            For a = 1 To 61 Step 1
                ' Second try, run only when the left-neighbour pass matched nothing. Here the
                ' piece sits left of a neighbour, keyed g and accepting codes 1 or 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle7_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' The target Left is the neighbour's Left minus 30. For a
                                ' neighbour at Left 200 the target is 170, so drops with Left from
                                ' 160 to 180 and Top within 10 px qualify.
                                If triangle7_6.Top - ctrl.Top <= 10 And triangle7_6.Top - ctrl.Top >= -10 And
                                   triangle7_6.Left - (ctrl.Left - 30) <= 10 And triangle7_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then 'test de la couleur du triangle

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()  'sous programme de recherche du chiffre
                                        chiffre2g = chiffreg
                                        triangle7_6.Top = ctrl.Top
                                        ' This snap gives the exact coordinates that the following
                                        ' checks compare against.
                                        triangle7_6.Left = ctrl.Left - 30
                                        triangle7_6.Enabled = False 'desactive le triangle sur lequel il se trouve

                                        trg2 = 1 'autorisation pour les autres triangles du cote gauche
                                        ' gauche is set only by this try.
                                        gauche = 1
                                    Else
                                        triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                        triangle7_6.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b

            Next a

            '<<<<<<<<<<<<<<<verification du coté droit : triangle à gauche si le triangle à gauche <<<<<<<
            If trg2 = 1 Then
                ' Then looks for a neighbour exactly 30 px to the left at the same Top, keyed d
                ' with codes 2 or 4. A match gives chiffre3d and trd2; a mismatch sends the piece
                ' home.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle7_6.Left - 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'test de la couleur du triangle

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"  'sous programme de recherche du chiffre
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            '<<<<<<<<<<<<<<<<<<<verification du coté droit : triangle à la base <<<<<<<<<<<<<<<<<<<<<<<<

            If trg2 = 1 Then
                ' Neighbour exactly 53 px above at the same Left, as in the first try. A match
                ' gives chiffre4b and trh2.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()
                                    If triangle7_6.Top - 53 = ctrl3.Top And triangle7_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then 'test de la couleur du triangle

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"  'sous programme de recherche du chiffre
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            '<<<<<<<<<<<<<<<<<<<<<<<vérifier que le triangle soit disponible pour un calcul >>>>>>>>>>>>>>>>>

            For h = 1 To 61 Step 1
                ' Same occupied-spot check as in the first try.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                ' This piece is excluded by name for the same reason as before,
                                ' since it is now disabled at its own snapped position.
                                If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                    triangle7_6.Enabled = True
                                    triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                    triangle7_6.Left = triangle7_1.Left
                                    triangle7_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Form filling mirrors the first try with the sides swapped. chiffre2g pairs with
            ' chiffre1d and chiffre3d with chiffre1g; the third pair is unchanged.
            If trg2 = 1 Then   ' présentation des réponses
                Dim a1 As New calculseul
                a1.Show()

                If operation = 1 Then
                    a1.chiffre1.Text = chiffre2g
                    a1.chiffre2.Text = chiffre1d
                    a1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g 4 and chiffre1d 2 the form shows 4 - 2; with chiffre2g 1 it
                    ' shows 2 - 1.
                    If chiffre2g > chiffre1d Then
                        a1.chiffre1.Text = chiffre2g
                        a1.chiffre2.Text = chiffre1d
                    Else
                        a1.chiffre1.Text = chiffre1d
                        a1.chiffre2.Text = chiffre2g
                    End If

                    a1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        a1.chiffre1.Text = chiffre2g
                        a1.chiffre2.Text = chiffre1d
                    Else
                        a1.chiffre1.Text = chiffre1d
                        a1.chiffre2.Text = chiffre2g
                    End If

                    a1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        a1.chiffre1.Text = chiffre2g
                        a1.chiffre2.Text = chiffre1d
                    Else
                        a1.chiffre1.Text = chiffre1d
                        a1.chiffre2.Text = chiffre2g
                    End If

                    a1.signe1.Text = ":"
                End If

                ' The second pair comes from the left-hand neighbour in this try.
                If trd2 = 1 Then
                    If operation = 1 Then
                        a1.chiffre3.Text = chiffre3d
                        a1.chiffre4.Text = chiffre1g
                        a1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            a1.chiffre3.Text = chiffre3d
                            a1.chiffre4.Text = chiffre1g
                        Else
                            a1.chiffre3.Text = chiffre1g
                            a1.chiffre4.Text = chiffre3d
                        End If

                        a1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            a1.chiffre3.Text = chiffre3d
                            a1.chiffre4.Text = chiffre1g
                        Else
                            a1.chiffre3.Text = chiffre1g
                            a1.chiffre4.Text = chiffre3d
                        End If

                        a1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            a1.chiffre3.Text = chiffre3d
                            a1.chiffre4.Text = chiffre1g
                        Else
                            a1.chiffre3.Text = chiffre1g
                            a1.chiffre4.Text = chiffre3d
                        End If

                        a1.signe2.Text = ":"

                    End If
                End If


                ' Third pair, again chiffre4b against chiffre1h.
                If trh2 = 1 Then ' vérifier les résultats

                    If operation = 1 Then
                        a1.chiffre5.Text = chiffre4b
                        a1.chiffre6.Text = chiffre1h
                        a1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            a1.chiffre5.Text = chiffre4b
                            a1.chiffre6.Text = chiffre1h
                        Else
                            a1.chiffre5.Text = chiffre1h
                            a1.chiffre6.Text = chiffre4b
                        End If

                        a1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            a1.chiffre5.Text = chiffre4b
                            a1.chiffre6.Text = chiffre1h
                        Else
                            a1.chiffre5.Text = chiffre1h
                            a1.chiffre6.Text = chiffre4b
                        End If

                        a1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            a1.chiffre5.Text = chiffre4b
                            a1.chiffre6.Text = chiffre1h
                        Else
                            a1.chiffre5.Text = chiffre1h
                            a1.chiffre6.Text = chiffre4b
                        End If

                        a1.signe3.Text = ":"
                    End If
                End If


                ' Missing pairs show slashes and lock their result boxes, exactly as in the first
                ' try.
                If trd2 = 0 Then

                    a1.chiffre3.Text = "/"
                    a1.chiffre4.Text = "/"
                    a1.resultat2.Text = "/"
                    a1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    a1.chiffre5.Text = "/"
                    a1.chiffre6.Text = "/"
                    a1.resultat3.Text = "/"
                    a1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    a1.total.Text = "/"
                    a1.total.Enabled = False
                End If

                ' Prefixes follow the same rule as in the first try, using trd2 and trh2.
                If chiffremultiple = 1 Then
                    a1.m1.Text = nombrechiffre & " x"
                    a1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        a1.m3.Text = nombrechiffre & " x"
                        a1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        a1.m5.Text = nombrechiffre & " x"
                        a1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        '************************************************
        'verification du triangle du milieu
        'première condition
        If trg1 = 0 And trg2 = 0 Then
            '<<<<<<<<<<<<<<<<<<<<<<<<<verification a partir des triangles placés en dessous>>>>>>>>>>>>>>>>>>
            For a = 1 To 61 Step 1
                ' Third try, run only when neither side matched: the neighbour is above.
                ' Subtracting 53 makes a piece exactly 53 px below the neighbour give 0. With the
                ' neighbour at Top 100, drops with Top from 143 to 163 and Left within 10 px
                ' qualify. Keyed b with codes 3 or 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle7_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                If triangle7_6.Top - ctrl.Top - 53 <= 10 And triangle7_6.Top - ctrl.Top - 53 >= -10 And
                                   triangle7_6.Left - ctrl.Left <= 10 And triangle7_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then 'test de la couleur du triangle

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()  'sous programme de recherche du chiffre
                                        chiffre2b = chiffreb
                                        ' The piece snaps 53 px below the neighbour at the same
                                        ' Left, the offset the exact checks below assume.
                                        triangle7_6.Top = ctrl.Top + 53
                                        triangle7_6.Left = ctrl.Left
                                        triangle7_6.Enabled = False 'desactive le triangle sur lequel il se trouve

                                        trg3 = 1 'autorisation pour les autres triangles du cote gauche
                                    Else
                                        triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                        triangle7_6.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b

            Next a

            '<<<<<<<<<<<<<<<verification du coté droit : triangle à gauche si le triangle à gauche <<<<<<<
            If trg3 = 1 Then
                ' Then looks for a neighbour exactly 30 px to the left (key d, codes 2 or 4). It
                ' supplies chiffre3d for the second pair.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle7_6.Left - 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'test de la couleur du triangle

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"  'sous programme de recherche du chiffre
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            '<<<<<<<<<<<<<<<<<<<verification du coté droit : triangle à la base <<<<<<<<<<<<<<<<<<<<<<<<

            If trg3 = 1 Then
                ' Here the third pair comes from a neighbour exactly 30 px to the right (key g,
                ' codes 1 or 4), not from above. A match gives chiffre4g and trh3.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle7_6.Left + 30 = ctrl3.Left And triangle7_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'test de la couleur du triangle

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"  'sous programme de recherche du chiffre
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            '<<<<<<<<<<<<<<<<<<<<<<<vérifier que le triangle soit disponible pour un calcul >>>>>>>>>>>>>>>>>

            For h = 1 To 61 Step 1
                ' Same occupied-spot check, using the position snapped below the upper neighbour.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then

                                    triangle7_6.Enabled = True

                                    triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
                                    triangle7_6.Left = triangle7_1.Left
                                    triangle7_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Pairs in this try: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then   ' présentation des réponses
                Dim a1 As New calculseul
                a1.Show()

                If operation = 1 Then
                    a1.chiffre1.Text = chiffre2b
                    a1.chiffre2.Text = chiffre1h
                    a1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2b 6 and chiffre1h 5 the form shows 6 - 5; with chiffre2b 2 it
                    ' shows 5 - 2.
                    If chiffre2b > chiffre1h Then
                        a1.chiffre1.Text = chiffre2b
                        a1.chiffre2.Text = chiffre1h
                    Else
                        a1.chiffre1.Text = chiffre1h
                        a1.chiffre2.Text = chiffre2b
                    End If

                    a1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        a1.chiffre1.Text = chiffre2b
                        a1.chiffre2.Text = chiffre1h
                    Else
                        a1.chiffre1.Text = chiffre1h
                        a1.chiffre2.Text = chiffre2b
                    End If

                    a1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        a1.chiffre1.Text = chiffre2b
                        a1.chiffre2.Text = chiffre1h
                    Else
                        a1.chiffre1.Text = chiffre1h
                        a1.chiffre2.Text = chiffre2b
                    End If

                    a1.signe1.Text = ":"
                End If

                ' The second pair comes from the left-hand neighbour.
                If trd3 = 1 Then
                    If operation = 1 Then
                        a1.chiffre3.Text = chiffre3d
                        a1.chiffre4.Text = chiffre1g
                        a1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            a1.chiffre3.Text = chiffre3d
                            a1.chiffre4.Text = chiffre1g
                        Else
                            a1.chiffre3.Text = chiffre1g
                            a1.chiffre4.Text = chiffre3d
                        End If

                        a1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            a1.chiffre3.Text = chiffre3d
                            a1.chiffre4.Text = chiffre1g
                        Else
                            a1.chiffre3.Text = chiffre1g
                            a1.chiffre4.Text = chiffre3d
                        End If

                        a1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            a1.chiffre3.Text = chiffre3d
                            a1.chiffre4.Text = chiffre1g
                        Else
                            a1.chiffre3.Text = chiffre1g
                            a1.chiffre4.Text = chiffre3d
                        End If

                        a1.signe2.Text = ":"

                    End If
                End If


                ' The third pair in this try reads chiffre4g, not chiffre4b.
                If trh3 = 1 Then ' vérifier les résultats

                    If operation = 1 Then
                        a1.chiffre5.Text = chiffre4g
                        a1.chiffre6.Text = chiffre1d
                        a1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            a1.chiffre5.Text = chiffre4g
                            a1.chiffre6.Text = chiffre1d
                        Else
                            a1.chiffre5.Text = chiffre1d
                            a1.chiffre6.Text = chiffre4g
                        End If

                        a1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            a1.chiffre5.Text = chiffre4g
                            a1.chiffre6.Text = chiffre1d
                        Else
                            a1.chiffre5.Text = chiffre1d
                            a1.chiffre6.Text = chiffre4g
                        End If

                        a1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            a1.chiffre5.Text = chiffre4g
                            a1.chiffre6.Text = chiffre1d
                        Else
                            a1.chiffre5.Text = chiffre1d
                            a1.chiffre6.Text = chiffre4g
                        End If

                        a1.signe3.Text = ":"
                    End If
                End If


                ' Slashes and locked boxes for the pairs without a neighbour, as in the other
                ' tries.
                If trd3 = 0 Then

                    a1.chiffre3.Text = "/"
                    a1.chiffre4.Text = "/"
                    a1.resultat2.Text = "/"
                    a1.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    a1.chiffre5.Text = "/"
                    a1.chiffre6.Text = "/"
                    a1.resultat3.Text = "/"
                    a1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    a1.total.Text = "/"
                    a1.total.Enabled = False

                End If

                ' Prefix rule as before, using trd3 and trh3.
                If chiffremultiple = 1 Then
                    a1.m1.Text = nombrechiffre & " x"
                    a1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        a1.m3.Text = nombrechiffre & " x"
                        a1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        a1.m5.Text = nombrechiffre & " x"
                        a1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' No try placed the piece, so it returns to triangle7_1's spot. No pass disabled it, so it
        ' remains draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_6.Top = triangle7_1.Top    'remettre le triangle à sa place initiale
            triangle7_6.Left = triangle7_1.Left

        End If

        ' The counter rises once per successful drop. Early exits on a wrong colour code or an
        ' occupied spot return before this point, so they are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
