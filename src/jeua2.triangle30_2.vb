' Handles the release of a dragged triangle piece on the board panel. A right click swaps it for
' triangle30_3. A left release tries to snap it beside or under a triangle that is already placed,
' checking the colour of each touching edge. Three snap attempts run in a fixed order (right of a
' placed piece, then left of one, then under one), and each later attempt runs only when the
' earlier ones found nothing. Edge colours and digits pass through the couleur_triangle and
' chiffrage helpers via the couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb fields. An
' accepted drop opens a calculseul form with one to three arithmetic pairs and bumps the piece
' counter, while a colour mismatch or an occupied slot sends the piece back to triangle30_1's
' position.
Imports System.Math
Imports System.Media
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The tr flags ending in 1, 2 and 3 belong to the right-of, left-of and under snap attempts,
    ''' in that order. The g, d and h flags of each set mean main snap found, side neighbour found
    ''' and upper neighbour found. Every Exit Sub below leaves before the counter update at the end,
    ''' so a refused drop is never counted.
    ''' </summary>
    Private Sub triangle30_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_2.MouseUpEvent
        ' e.button uses the ActiveX codes: 2 is the right button and 1 is the left. This block ends
        ' the handler, so the snap search below does not run on triangle30_2 after the swap.
        If e.button = 2 Then
            ' Only visibility and z-order change here; triangle30_3 keeps whatever position it
            ' already had.
            triangle30_2.Visible = False
            triangle30_3.Visible = True
            triangle30_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any button code other than 1 or 2 still runs the
        ' snap search below with the flag untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags go back to 0 on each release, so a flag set by an earlier drop cannot
        ' steer this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        ' chiffres avant placement triangle30_2
        trg2 = 0
        trd2 = 0
        trh2 = 0
        'compare a compteur pour qu'au minimum 1 seul triangle soit placer 
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'compare a compteur pour qu'au minimum 1 seul triangle soit placer 

        chiffre1g = 4    'si plac 2 triangle en a=7 error variable chiffreg and chiffreb ne change pas 
        '(chiffre ne peut pas se replacer suite a compteur initialiser uniquement au debut du jeu)
        chiffre1d = 1
        ' Together with chiffre1g and chiffre1d above, these are this piece's own digits: 4 on its
        ' g side, 1 on its d side, 9 on its h side. Every exercise row below pairs one of them
        ' with the digit read from the neighbouring edge it touches.
        chiffre1h = 9

        ' The names are built from 61 indices and the odd suffixes 1, 3 and 5, which gives 183
        ' names, and each name scans the whole of Panel1. triangle30_2 has an even suffix, so it
        ' can never match itself here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how every search in this handler recognises a piece
                        ' already placed. The piece must also be dropped above socle1's top minus
                        ' one triangle height. For example, with socle1.Top 500 and a height of
                        ' 50, Top must be under 450.
                        If ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is 8 characters long, so Mid from position 9 keeps the
                            ' index part. For "triangle12_3" that gives "12_3", and couleur1
                            ' becomes "coul12_3d", the d edge that faces a piece 30 px to its
                            ' right. couleur_triangle turns that name into the code in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop may miss the target by up to 10 px on each axis. For
                            ' example, with the anchor at Top 100, Left 220 the target is Left
                            ' 250. A drop at Top 108, Left 245 gives offsets 8 and -5, both inside
                            ' ±10, so it snaps.
                            If triangle30_2.Top - ctrl.Top <= 10 And triangle30_2.Top - ctrl.Top >= -10 And triangle30_2.Left - (ctrl.Left + 30) <= 10 And triangle30_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts colour 1 or 4, a g edge 3 or 4 and a b edge 2
                                ' or 4, so code 4 passes every side. A mismatch sends the piece
                                ' home and ends the handler: no exercise opens and the counter
                                ' does not move.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is given the same edge name as couleur1, and
                                    ' chiffrage turns it into chiffred. That value is kept in
                                    ' chiffre2d, which row 1 of the exercise reads later.
                                    chiffrage()
                                    chiffre2d = chiffred     ' triangle a droite
                                    ' Snapping sets exact coordinates, not the rough drop point.
                                    ' That is why the neighbour and occupancy checks further down
                                    ' can use plain equality on Top and Left.
                                    triangle30_2.Top = ctrl.Top
                                    triangle30_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so the searches count
                                    ' it as a board piece from now on.
                                    triangle30_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The colour test failed, so the piece goes back to
                                    ' triangle30_1's position and the handler stops before any
                                    ' exercise or counting.
                                    triangle30_2.Top = triangle30_1.Top
                                    triangle30_2.Left = triangle30_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' si il y  un triangle a droite
        If trg1 = 1 Then
            ' With the piece now fixed 30 px to the right of its anchor, this looks for a placed
            ' piece exactly 30 px further right on the same row. Its g edge is the one touching
            ' this piece's d side.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This is an exact match, with no tolerance. For example, a piece
                                ' snapped at Left 250, Top 100 needs a neighbour at Left 280, Top
                                ' 100.
                                If triangle30_2.Left + 30 = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the exercise, paired with this
                                        ' piece's d digit.
                                        chiffre3g = chiffreg '2 triangle a droite
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so it is enabled
                                        ' again on the way home. Otherwise it would stay locked at
                                        ' triangle30_1's spot.
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        triangle30_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        If trg1 = 1 Then
            ' This checks for a placed piece one row higher, 53 px up at the same Left; its b edge
            ' faces this piece's h side. For example, a piece at Top 153 looks for one at Top 100.
            For f = 1 To 61 'permet de verifie si triangle30_1 a des triangle pour ne pas avoir d'erreur de couleur 
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle30_2.Top - 53 = ctrl3.Top And triangle30_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row 3 of the exercise, paired with this
                                        ' piece's h digit.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        triangle30_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'verication si triangle30_1 a des triangle  
        For h = 1 To 61
            ' This occupancy check uses the even suffixes 2, 4 and 6, the set that contains
            ' triangle30_2 itself, which is why its own name is excluded. It runs even when
            ' nothing snapped, and it refuses a spot already held by a placed piece with an even
            ' suffix.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Both coordinates must match exactly. Only a piece sitting on the
                            ' very spot where this one landed counts.
                            If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                triangle30_2.Enabled = True
                                triangle30_2.Top = triangle30_1.Top
                                triangle30_2.Left = triangle30_1.Left
                                triangle30_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each snap branch makes its own calculseul instance. The form is shown first and then
        ' filled field by field from the values gathered above.
        If trg1 = 1 Then
            Dim calculseul6 As New calculseul
            calculseul6.Show()
            ' The codes in operation are 1 for +, 2 for -, 3 for x and 4 for :. Row 1 pairs the
            ' anchor's d digit (chiffre2d) with this piece's g digit, 4.
            If operation = 1 Then 'addition
                calculseul6.chiffre1.Text = chiffre2d
                calculseul6.chiffre2.Text = chiffre1g

                calculseul6.signe1.Text = "+"

            ElseIf operation = 2 Then 'soustraction

                ' For subtraction the larger value goes first, so the difference is never
                ' negative. For example, chiffre2d 7 gives "7 - 4", but chiffre2d 3 gives "4 - 3".
                ' When the two are equal, the Else branch runs and the values look the same either
                ' way.
                If chiffre2d > chiffre1g Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If

                calculseul6.signe1.Text = "-"

            ElseIf operation = 3 Then 'multiplication
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies from
                ' 1 up to 3 and Int gives only 1 or 2. For example, 0.73 gives 2.46, which becomes
                ' 2 and puts the piece's digit first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If
                calculseul6.signe1.Text = "x"
            ElseIf operation = 4 Then 'division

                ' Division orders its operands like subtraction, so the dividend shown is never
                ' the smaller value.
                If chiffre2d > chiffre1g Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If

                calculseul6.signe1.Text = ":"
            End If

            ' Row 2 exists only when the neighbour further right was found. It pairs that
            ' neighbour's g digit (chiffre3g) with this piece's d digit, 1.
            If trd1 = 1 Then 'si on a placer le triangle30_2 de sorte que triangle30_2 un autre triangle a droit 
                'et que la couleur correspond 

                If operation = 1 Then 'addition
                    calculseul6.chiffre3.Text = chiffre3g
                    calculseul6.chiffre4.Text = chiffre1d

                    calculseul6.signe2.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    If chiffre3g > chiffre1d Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If

                    calculseul6.signe2.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If
                    calculseul6.signe2.Text = "x"
                ElseIf operation = 4 Then 'division

                    If chiffre3g > chiffre1d Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If

                    calculseul6.signe2.Text = ":"
                End If
            End If

            ' Row 3 exists only when a piece one row up was found. It pairs that piece's b digit
            ' (chiffre4b) with this piece's h digit, 9.
            If trh1 = 1 Then 'si on a placer le triangle30_2 de sorte que triangle30_2 un autre triangle a haut z
                'et que la couleur correspond 
                If operation = 1 Then 'addition
                    calculseul6.chiffre5.Text = chiffre4b
                    calculseul6.chiffre6.Text = chiffre1h

                    calculseul6.signe3.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    If chiffre4b > chiffre1h Then
                        calculseul6.chiffre5.Text = chiffre4b
                        calculseul6.chiffre6.Text = chiffre1h
                    Else
                        calculseul6.chiffre5.Text = chiffre1h
                        calculseul6.chiffre6.Text = chiffre4b
                    End If

                    calculseul6.signe3.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul6.chiffre5.Text = chiffre4b
                        calculseul6.chiffre6.Text = chiffre1h
                    Else
                        calculseul6.chiffre5.Text = chiffre1h
                        calculseul6.chiffre6.Text = chiffre4b
                    End If
                    calculseul6.signe3.Text = "x"
                ElseIf operation = 4 Then 'division

                    If chiffre4b > chiffre1h Then
                        calculseul6.chiffre5.Text = chiffre4b
                        calculseul6.chiffre6.Text = chiffre1h
                    Else
                        calculseul6.chiffre5.Text = chiffre1h
                        calculseul6.chiffre6.Text = chiffre4b
                    End If

                    calculseul6.signe3.Text = ":"
                End If
            End If

            ' Rows with no matching neighbour show "/" in every box, and their result box is
            ' disabled so no answer can be typed there.
            If trd1 = 0 Then
                calculseul6.chiffre3.Text = "/"
                calculseul6.chiffre4.Text = "/"
                calculseul6.resultat2.Text = "/"
                calculseul6.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul6.chiffre5.Text = "/"
                calculseul6.chiffre6.Text = "/"
                calculseul6.resultat3.Text = "/"
                calculseul6.resultat3.Enabled = False
            End If
            ' The total box stays usable only when at least one extra row exists. With a single
            ' pair there is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul6.total.Text = "/"
                calculseul6.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets a multiplier label built from
            ' nombrechiffre; for example, 3 gives "3 x". The m1/m2 labels are always set, and m3
            ' to m6 only for the rows in use.
            If chiffremultiple = 1 Then
                calculseul6.m1.Text = nombrechiffre & " x"
                calculseul6.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul6.m3.Text = nombrechiffre & " x"
                    calculseul6.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul6.m5.Text = nombrechiffre & " x"
                    calculseul6.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '-------------------------------------------------------------------------------------------
        If trg1 = 0 Then


            ' This second attempt runs only when no right-side snap happened. It mirrors the
            ' first: the piece goes 30 px to the LEFT of a placed piece, so that piece's g edge is
            ' tested, with colour 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target is ctrl.Left - 30. For example, an anchor at Left 220
                                ' makes Left 190 the target, and a drop at Left 198 (offset 8)
                                ' still snaps.
                                If triangle30_2.Top - ctrl.Top <= 10 And triangle30_2.Top - ctrl.Top >= -10 And triangle30_2.Left - (ctrl.Left - 30) <= 10 And triangle30_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_2.Top = ctrl.Top
                                        triangle30_2.Left = ctrl.Left - 30
                                        triangle30_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap. It is not
                                        ' read anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then 'et triangle30_1 et triangle30_2 sont colle
                ' With the piece fixed left of its anchor, this looks for a placed piece exactly
                ' 30 px further left. Its d edge faces this piece's g side and must be colour 1 or
                ' 4.
                For c = 1 To 61 'trouver chifrre2d 
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle30_2.Left - 30 = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row 2 of this branch's exercise,
                                            ' paired with this piece's g digit.
                                            chiffre3d = chiffred 'recuperation
                                            trd2 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top
                                            triangle30_2.Left = triangle30_1.Left
                                            triangle30_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------------------------------------------------------------------------------------

            If trg2 = 1 Then
                ' This is the same upward check as in the first branch, re-run at the position
                ' where this branch snapped the piece.
                For f = 1 To 61 'permet de verifie si triangle30_1 a des triangle pour ne pas avoir d'erreur de couleur 
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle30_2.Top - 53 = ctrl3.Top And triangle30_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top
                                            triangle30_2.Left = triangle30_1.Left
                                            triangle30_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'verication si triangle30_1 a des triangle  

            For h = 1 To 61
                ' The earlier occupancy check ran before this branch moved the piece. It is
                ' repeated here at the new spot, which may be taken.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                    triangle30_2.Enabled = True
                                    triangle30_2.Top = triangle30_1.Top
                                    triangle30_2.Left = triangle30_1.Left
                                    triangle30_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 here pairs the anchor's g digit (chiffre2g) with this piece's d digit. Row 2
            ' uses chiffre3d with the g digit, and row 3 uses chiffre4b with the h digit.
            If trg2 = 1 Then
                Dim calculseul7 As New calculseul
                calculseul7.Show()

                If operation = 1 Then 'addition
                    calculseul7.chiffre1.Text = chiffre2g
                    calculseul7.chiffre2.Text = chiffre1d

                    calculseul7.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    ' Here too the larger value goes first for subtraction, and again at 469 for
                    ' division.
                    If chiffre2g > chiffre1d Then
                        calculseul7.chiffre1.Text = chiffre2g
                        calculseul7.chiffre2.Text = chiffre1d
                    Else
                        calculseul7.chiffre1.Text = chiffre1d
                        calculseul7.chiffre2.Text = chiffre2g
                    End If

                    calculseul7.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul7.chiffre1.Text = chiffre2g
                        calculseul7.chiffre2.Text = chiffre1d
                    Else
                        calculseul7.chiffre1.Text = chiffre1d
                        calculseul7.chiffre2.Text = chiffre2g
                    End If
                    calculseul7.signe1.Text = "x"
                ElseIf operation = 4 Then 'division

                    If chiffre2g > chiffre1d Then
                        calculseul7.chiffre1.Text = chiffre2g
                        calculseul7.chiffre2.Text = chiffre1d
                    Else
                        calculseul7.chiffre1.Text = chiffre1d
                        calculseul7.chiffre2.Text = chiffre2g
                    End If

                    calculseul7.signe1.Text = ":"
                End If

                If trd2 = 1 Then 'si on a placer le triangle30_2 de sorte que triangle30_2 un autre triangle a droite 'et que la couleur correspond 
                    If operation = 1 Then 'addition
                        calculseul7.chiffre3.Text = chiffre3d
                        calculseul7.chiffre4.Text = chiffre1g

                        calculseul7.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction

                        If chiffre3d > chiffre1g Then
                            calculseul7.chiffre3.Text = chiffre3d
                            calculseul7.chiffre4.Text = chiffre1g
                        Else
                            calculseul7.chiffre3.Text = chiffre1g
                            calculseul7.chiffre4.Text = chiffre3d
                        End If

                        calculseul7.signe2.Text = "-"

                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul7.chiffre3.Text = chiffre3d
                            calculseul7.chiffre4.Text = chiffre1g
                        Else
                            calculseul7.chiffre3.Text = chiffre1g
                            calculseul7.chiffre4.Text = chiffre3d
                        End If
                        calculseul7.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division

                        If chiffre3d > chiffre1g Then
                            calculseul7.chiffre3.Text = chiffre3d
                            calculseul7.chiffre4.Text = chiffre1g
                        Else
                            calculseul7.chiffre3.Text = chiffre1g
                            calculseul7.chiffre4.Text = chiffre3d
                        End If

                        calculseul7.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then 'si on a placer le triangle30_2 de sorte que triangle30_2 un autre triangle a haut z
                    'et que la couleur correspond 
                    If operation = 1 Then 'addition
                        calculseul7.chiffre5.Text = chiffre4b
                        calculseul7.chiffre6.Text = chiffre1h

                        calculseul7.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction

                        If chiffre4b > chiffre1h Then
                            calculseul7.chiffre5.Text = chiffre4b
                            calculseul7.chiffre6.Text = chiffre1h
                        Else
                            calculseul7.chiffre5.Text = chiffre1h
                            calculseul7.chiffre6.Text = chiffre4b
                        End If

                        calculseul7.signe3.Text = "-"

                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul7.chiffre5.Text = chiffre4b
                            calculseul7.chiffre6.Text = chiffre1h
                        Else
                            calculseul7.chiffre5.Text = chiffre1h
                            calculseul7.chiffre6.Text = chiffre4b
                        End If
                        calculseul7.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division

                        If chiffre4b > chiffre1h Then
                            calculseul7.chiffre5.Text = chiffre4b
                            calculseul7.chiffre6.Text = chiffre1h
                        Else
                            calculseul7.chiffre5.Text = chiffre1h
                            calculseul7.chiffre6.Text = chiffre4b
                        End If
                        calculseul7.signe3.Text = ":"
                    End If
                End If

                ' As in the first exercise, rows whose neighbour flag is still 0 show "/" and
                ' their result boxes are disabled.
                If trd2 = 0 Then
                    calculseul7.chiffre3.Text = "/"
                    calculseul7.chiffre4.Text = "/"
                    calculseul7.resultat2.Text = "/"
                    calculseul7.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul7.chiffre5.Text = "/"
                    calculseul7.chiffre6.Text = "/"
                    calculseul7.resultat3.Text = "/"
                    calculseul7.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul7.total.Text = "/"
                    calculseul7.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul7.m1.Text = nombrechiffre & " x"
                    calculseul7.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul7.m3.Text = nombrechiffre & " x"
                        calculseul7.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul7.m5.Text = nombrechiffre & " x"
                        calculseul7.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '------------
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when neither side snap happened. It puts the piece one
            ' row BELOW a placed piece, 53 px down at the same Left, and that piece's b edge must
            ' be colour 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target row is ctrl.Top + 53, with the same ±10 px tolerance.
                                ' For example, an anchor at Top 100 and a drop at Top 160 give 160
                                ' - 100 - 53 = 7, so the piece snaps to Top 153.
                                If triangle30_2.Top - ctrl.Top - 53 <= 10 And triangle30_2.Top - ctrl.Top - 53 >= -10 And triangle30_2.Left - ctrl.Left <= 10 And triangle30_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b pairs with this piece's h digit, 9, in row 1
                                        ' of this branch's exercise.
                                        chiffre2b = chiffreb
                                        triangle30_2.Top = ctrl.Top + 53
                                        triangle30_2.Left = ctrl.Left
                                        triangle30_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_2.Top = triangle30_1.Top
                                        triangle30_2.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then 'et triangle30_1 et triangle30_2 sont colle
                ' After snapping under its anchor, the piece looks for a placed piece exactly 30
                ' px to its left on the same row, with its d edge coloured 1 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle30_2.Left - 30 = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top
                                            triangle30_2.Left = triangle30_1.Left
                                            triangle30_2.Enabled = True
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
                ' Then it looks for a placed piece exactly 30 px to its right on the same row.
                ' That piece's g edge must be colour 3 or 4, and its digit ends up in chiffre4g.
                For f = 1 To 61 'permet de verifie si triangle30_1 a des triangle pour ne pas avoir d'erreur de couleur 
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle30_2.Left + 30 = ctrl3.Left And triangle30_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top
                                            triangle30_2.Left = triangle30_1.Left
                                            triangle30_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'verication si triangle30_1 a des triangle
            For h = 1 To 61
                ' The occupancy check runs once more at the position set by this third branch.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                    triangle30_2.Enabled = True
                                    triangle30_2.Top = triangle30_1.Top
                                    triangle30_2.Left = triangle30_1.Left
                                    triangle30_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the upper anchor's b digit (chiffre2b) with this piece's h digit. Row 2
            ' pairs the left neighbour's d digit (chiffre3d) with this piece's g digit.
            If trg3 = 1 Then
                Dim calculseul8 As New calculseul
                calculseul8.Show()

                If operation = 1 Then 'addition
                    calculseul8.chiffre1.Text = chiffre2b
                    calculseul8.chiffre2.Text = chiffre1h

                    calculseul8.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction

                    If chiffre2b > chiffre1h Then
                        calculseul8.chiffre1.Text = chiffre2b
                        calculseul8.chiffre2.Text = chiffre1h
                    Else
                        calculseul8.chiffre1.Text = chiffre1h
                        calculseul8.chiffre2.Text = chiffre2b
                    End If

                    calculseul8.signe1.Text = "-"

                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul8.chiffre1.Text = chiffre2b
                        calculseul8.chiffre2.Text = chiffre1h
                    Else
                        calculseul8.chiffre1.Text = chiffre1h
                        calculseul8.chiffre2.Text = chiffre2b
                    End If
                    calculseul8.signe1.Text = "x"
                ElseIf operation = 4 Then 'division

                    If chiffre2b > chiffre1h Then
                        calculseul8.chiffre1.Text = chiffre2b
                        calculseul8.chiffre2.Text = chiffre1h
                    Else
                        calculseul8.chiffre1.Text = chiffre1h
                        calculseul8.chiffre2.Text = chiffre2b
                    End If
                    calculseul8.signe1.Text = ":"
                End If

                If trd3 = 1 Then 'si on a placer le triangle30_2 de sorte que triangle30_2 un autre triangle a droite 'et que la couleur correspond 
                    If operation = 1 Then 'addition
                        calculseul8.chiffre3.Text = chiffre3d
                        calculseul8.chiffre4.Text = chiffre1g

                        calculseul8.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction

                        If chiffre3d > chiffre1g Then
                            calculseul8.chiffre3.Text = chiffre3d
                            calculseul8.chiffre4.Text = chiffre1g
                        Else
                            calculseul8.chiffre3.Text = chiffre1g
                            calculseul8.chiffre4.Text = chiffre3d
                        End If

                        calculseul8.signe2.Text = "-"

                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul8.chiffre3.Text = chiffre3d
                            calculseul8.chiffre4.Text = chiffre1g
                        Else
                            calculseul8.chiffre3.Text = chiffre1g
                            calculseul8.chiffre4.Text = chiffre3d
                        End If
                        calculseul8.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division

                        If chiffre3d > chiffre1g Then
                            calculseul8.chiffre3.Text = chiffre3d
                            calculseul8.chiffre4.Text = chiffre1g
                        Else
                            calculseul8.chiffre3.Text = chiffre1g
                            calculseul8.chiffre4.Text = chiffre3d
                        End If

                        calculseul8.signe2.Text = ":"
                    End If
                End If

                ' Row 3 of this exercise is gated by trh3 and pairs chiffre4g with this piece's d
                ' digit, 1.
                If trh3 = 1 Then 'si on a placer le triangle30_2 de sorte que triangle30_2 un autre triangle a haut z
                    'et que la couleur correspond 
                    If operation = 1 Then 'addition
                        calculseul8.chiffre5.Text = chiffre4g
                        calculseul8.chiffre6.Text = chiffre1d

                        calculseul8.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction

                        If chiffre4h > chiffre1b Then
                            calculseul8.chiffre5.Text = chiffre4g
                            calculseul8.chiffre6.Text = chiffre1d
                        Else
                            calculseul8.chiffre5.Text = chiffre1d
                            calculseul8.chiffre6.Text = chiffre4g
                        End If

                        calculseul8.signe3.Text = "-"

                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul8.chiffre5.Text = chiffre4g
                            calculseul8.chiffre6.Text = chiffre1d
                        Else
                            calculseul8.chiffre5.Text = chiffre1d
                            calculseul8.chiffre6.Text = chiffre4g
                        End If
                        calculseul8.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division

                        ' For division the larger of chiffre4g and chiffre1d goes first, the same
                        ' ordering rule as the other rows.
                        If chiffre4g > chiffre1d Then
                            calculseul8.chiffre5.Text = chiffre4g
                            calculseul8.chiffre6.Text = chiffre1d
                        Else
                            calculseul8.chiffre5.Text = chiffre1d
                            calculseul8.chiffre6.Text = chiffre4g
                        End If
                        calculseul8.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get the same "/" placeholders and disabled result boxes as in the
                ' other two exercises.
                If trd3 = 0 Then
                    calculseul8.chiffre3.Text = "/"
                    calculseul8.chiffre4.Text = "/"
                    calculseul8.resultat2.Text = "/"
                    calculseul8.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul8.chiffre5.Text = "/"
                    calculseul8.chiffre6.Text = "/"
                    calculseul8.resultat3.Text = "/"
                    calculseul8.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul8.total.Text = "/"
                    calculseul8.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul8.m1.Text = nombrechiffre & " x"
                    calculseul8.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul8.m3.Text = nombrechiffre & " x"
                        calculseul8.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul8.m5.Text = nombrechiffre & " x"
                        calculseul8.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'si on a replacer nul part triangle30_2 revient a triangle30_1 a sa premiere place 
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt snapped, so the piece goes back to triangle30_1's position. A drop that
            ' snapped and then got sent home left earlier through Exit Sub and never reaches this
            ' point.
            triangle30_2.Top = triangle30_1.Top
            triangle30_2.Left = triangle30_1.Left
        End If
        ' Only a drop that snapped in some branch and passed every colour and occupancy check gets
        ' here with a flag set. The counter goes up by one and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
