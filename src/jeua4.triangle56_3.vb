' Handles the mouse release on the tile triangle56_3 in Panel1: a right click swaps it for
' triangle56_4, and other releases try to snap it beside or above a piece already laid. Three
' attempts run in order, trying the tile about 30 pixels right of a piece, then about 30 pixels
' left of one, then about 53 pixels above one, and each later attempt runs only when no earlier
' one snapped. A snap and each extra neighbour are accepted only when the shared couleur value,
' read right after couleur_triangle is called with the key in couleur1, is in the set allowed for
' that position. The neighbour's number is then read through chiffrage. A rejected couleur, or a
' tile left on top of another laid piece, sends the tile back to triangle56_2's position and ends
' the handler. A successful snap opens a new calculseul form with up to three operand pairs, built
' from the tile's numbers 2, 3 and 4 and its neighbours' numbers, with the sign chosen by
' operation, and raises the counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub in this handler ends it before the counter update and the closing reset, so
    ''' each rejection branch puts the tile back at triangle56_2's position itself; a release that
    ''' reaches the end with no snap is reset by the last block instead.
    ''' </summary>
    Private Sub triangle56_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_3.MouseUpEvent
        ' The right button swaps this tile for triangle56_4 and brings it to the front. The
        ' placement checks below do not run for triangle56_3.
        If e.button = 2 Then
            triangle56_3.Visible = False
            triangle56_4.Visible = True
            triangle56_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release of any other button except the right
        ' one leaves the flag as it was and still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine class-level flags keep their values from the previous release, so they are
        ' cleared before any test. In attempt N, trgN records that the tile snapped, trdN that a
        ' neighbour at the side was found, and trhN that one 53 pixels below was found; the
        ' form-filling blocks and the counter read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' chiffre1g, chiffre1d and chiffre1b are fixed at 2, 3 and 4 on every release. In the
        ' form, chiffre1g is paired with the number of a piece to the tile's left, chiffre1d with
        ' one to its right, and chiffre1b with one 53 pixels below.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 4

        'DEBUT TEST
        For a = 1 To 61
            ' First attempt: the tile is tested as lying about 30 pixels to the right of a laid
            ' piece. Only the even suffixes 2, 4 and 6 are built, so 61 times 3 = 183 names are
            ' tried, and each one is compared by Name with every control in Panel1.
            For b = 2 To 6 Step 2
                ' Mid from position 9 skips the eight letters of triangle, so for triangle56_2 it
                ' returns 56_2 and the colour key below becomes coul56_2d; the length 12 only has
                ' to reach past the end of the name.
                triangle = "triangle" & a & "_" & b
                ' A candidate must already be laid, which this code marks with Enabled = False,
                ' and its Top must be above socle1.Top less one triangle1_1 height. The tile
                ' matches when its Top is within 10 of the piece's Top and its Left is within 10
                ' of the piece's Left + 30. With a piece at Left 100, Top 200, a tile dropped at
                ' Left 125, Top 195 gives offsets -5 and -5 and matches, while Left 145 gives 15
                ' and does not.
                For Each ctrl In Panel1.Controls
                    'si un triangle a un nom
                    If ctrl.Name = triangle Then

                        'si le triangle est invisible et est à gauche du socle

                        If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                            'on cherche à connaitre la couleur du triangle selon son nom

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            'appel fonction calcul de la couleur x puis y

                            couleur_triangle()

                            'si le triangle se superpose au triangle rouge

                            If (triangle56_3.Top - ctrl.Top <= 10 And triangle56_3.Top - ctrl.Top >= -10) And (triangle56_3.Left - ctrl.Left - 30 <= 10 And triangle56_3.Left - ctrl.Left - 30 >= -10) Then

                                'on vérifie la couleur dans cette zone (moitie droite) (utilisation de l'ancien chiffre pour savoir si la couleur est dans la zone)

                                'si ancien chiffre anciencouleur(ancien car triangle1_11 considéré comme le contact) =2ou4

                                If couleur = 2 Or couleur = 4 Then
                                    'passage pour chercher la couleur dans les chiffres

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' Every chiffrage call in this handler reads its result from
                                    ' the field matching the key's last letter: a key ending in d
                                    ' is read from chiffred, one ending in g from chiffreg, and
                                    ' one ending in h from chiffreh.
                                    chiffrage()
                                    ' chiffre2d becomes the first operand of the form's first row,
                                    ' paired with chiffre1g.
                                    chiffre2d = chiffred

                                    'placement du rectangle a la place du triangle

                                    triangle56_3.Top = ctrl.Top
                                    ' The tile is placed exactly at the piece's Left + 30 and the
                                    ' piece's Top, so in the example above it lands at Left 130,
                                    ' Top 200. The later neighbour and overlap passes compare
                                    ' against this position with exact equality and no tolerance.
                                    triangle56_3.Left = ctrl.Left + 30
                                    ' Disabling the tile gives it the same laid state that the
                                    ' scans look for in other pieces, which is why the overlap
                                    ' pass has to exclude triangle56_3 by name.
                                    triangle56_3.Enabled = False
                                    ' The loops keep running after a snap, so the remaining names
                                    ' are still tested against the tile's new position.
                                    trg1 = 1
                                Else
                                    ' A piece in range whose couleur is not 2 or 4 rejects the
                                    ' drop: the tile is sent to triangle56_2's position, and the
                                    ' handler stops before any neighbour pass, form or counter
                                    ' update.
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If

                Next
            Next

        Next
        '  FIN TEST

        If trg1 = 1 Then

            'si ancien chiffre anciencouleur(ancien car triangle1_11 considéré comme le contact) =2ou4

            For c = 1 To 61 Step 1
                ' Right-neighbour pass, run only after a snap: a laid piece counts only if its
                ' Left is exactly the tile's Left + 30 and its Top is equal. For the tile at Left
                ' 130, Top 200, the piece must be at Left 160, Top 200.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    'sujet: une couleur par chiffre
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If (ctrl2.Enabled = False) Then

                                ' couleur1 is built and couleur_triangle is called for every laid
                                ' piece of this name before the position test, so couleur is
                                ' overwritten even for pieces that turn out not to touch the tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If ((triangle56_3.Left + 30 = ctrl2.Left) And (triangle56_3.Top = ctrl2.Top)) Then

                                    ' Here any couleur from 1 to 4 is accepted. Any other value
                                    ' rejects the drop, and because the snap already disabled the
                                    ' tile, the tile is re-enabled as well as moved back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        'passage pour chercher la couleur dans les chiffres

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of the second row,
                                        ' paired with chiffre1d, and trd1 turns that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        triangle56_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'Pour le rectangle joint aux 3 (triangle 4,3) 
        If trg1 = 1 Then

            ' Pass for a piece below: it must sit exactly 53 pixels lower at the same Left, so a
            ' tile at Top 200 needs a piece at Top 253. Its key ends in h, and only couleur 3 or 4
            ' is accepted.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    'sujet: une couleur par chiffre
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If (ctrl3.Enabled = False) Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle56_3.Top + 53 = ctrl3.Top) And (triangle56_3.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then

                                        'passage pour chercher la couleur dans les chiffres
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three attempts and feeds the
                                        ' third row, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        triangle56_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        'REAPPARITION DE LA VALEUR

        For h = 1 To 61 Step 1
            ' Overlap pass over the odd suffixes 1, 3 and 5, run whether or not a snap happened: a
            ' laid piece at exactly the tile's Top and Left means the tile sits on it.
            ' triangle56_3 has an odd suffix itself and is disabled after a snap, so the name test
            ' stops it from matching itself.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        'car couleurnoire = trianglenoirc
                        If (ctrl4.Enabled = False) Then

                            If (triangle56_3.Top = ctrl4.Top) And (triangle56_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle56_3") Then
                                ' The tile is re-enabled and sent back to triangle56_2's position,
                                ' and the handler stops before any form is shown or the counter
                                ' moves.
                                triangle56_3.Enabled = True
                                triangle56_3.Top = triangle56_2.Top
                                triangle56_3.Left = triangle56_2.Left

                                triangle56_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'EXECUTE LA DEMANDE
        If trg1 = 1 Then

            ' Each successful drop creates and shows a new calculseul form. Show is not modal, so
            ' the code goes straight on to fill the form's labels.
            Dim test = New calculseul()
            test.Show()

            ' operation picks the sign of every row: 1 gives +, 2 gives -, 3 gives x and 4 gives
            ' :. Any other value leaves chiffre1, chiffre2 and signe1 as the form created them,
            ' and the same holds for the rows turned on below.
            If operation = 1 Then
                'formule a+b=c

                test.chiffre1.Text = chiffre2d
                test.chiffre2.Text = chiffre1g
                test.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' For - and : the value that compares greater goes first, so chiffre2d 7 with
                ' chiffre1g 2 gives 7 - 2, and 2 with 7 also gives 7 - 2. Equal values take the
                ' Else branch and put chiffre1g first.
                If chiffre2d > chiffre1g Then

                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with even odds. Rnd 0.3 gives Int(1.6) = 1 and keeps chiffre2d first; Rnd
                ' 0.7 gives Int(2.4) = 2 and puts chiffre1g first. Randomize reseeds from the
                ' system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = "x"

            ElseIf operation = 4 Then


                ' Division uses the same larger-first order as subtraction, not the random order
                ' used for multiplication.
                If chiffre2d > chiffre1g Then

                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = ":"

            End If

            ' The second row is filled only when trd1 was set, pairing chiffre3g with chiffre1d
            ' under the same sign and ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    test.chiffre3.Text = chiffre3g
                    test.chiffre4.Text = chiffre1d
                    test.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If
                    test.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If
                    test.signe2.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If
                    test.signe2.Text = ":"

                End If
            End If

            ' The third row follows the same pattern with chiffre4h and chiffre1b, and is filled
            ' only when trh1 was set.
            If trh1 = 1 Then
                'pour le rectangle joint aux 3
                If operation = 1 Then
                    test.chiffre5.Text = chiffre4h
                    test.chiffre6.Text = chiffre1b
                    test.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If
                    test.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If
                    test.signe3.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre4h > chiffre1b Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If
                    test.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour shows / for both operands and for its result, and the result
            ' box is disabled so nothing can be typed into it.
            If trd1 = 0 Then
                test.chiffre3.Text = "/"
                test.chiffre4.Text = "/"
                test.resultat2.Text = "/"
                test.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                test.chiffre5.Text = "/"
                test.chiffre6.Text = "/"
                test.resultat3.Text = "/"
                test.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are empty, so an exercise with a
            ' single row shows no total.
            If trd1 = 0 And trh1 = 0 Then
                test.total.Text = "/"
                test.total.Enabled = False
            End If

            ' When chiffremultiple is 1, m1 and m2 always get nombrechiffre followed by x, for
            ' example 5 x when nombrechiffre is 5. m3 and m4, and m5 and m6, are set only when
            ' their row was filled.
            If chiffremultiple = 1 Then
                test.m1.Text = nombrechiffre & " x"
                test.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    test.m3.Text = nombrechiffre & " x"
                    test.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    test.m5.Text = nombrechiffre & " x"
                    test.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, reached only when the first did not snap: the tile is tested as lying
        ' about 30 pixels to the left of a laid piece, scanning the same names with the same laid
        ' and socle1 filter.
        If trg1 = 0 Then 'pour faire apparaitre la droite
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    'sujet: une couleur par chiffre
                    triangle = "triangle" & a & "_" & b
                    ' A match needs Top within 10 and the tile's Left within 10 of the piece's
                    ' Left - 30, so for a piece at Left 100 the tile's Left may be from 60 to 80.
                    ' Here the key ends in g, and any couleur from 1 to 4 is accepted.
                    For Each ctrl In Panel1.Controls
                        'si un triangle a un nom
                        If ctrl.Name = triangle Then

                            'si le triangle est invisible et est à gauche du socle

                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then

                                'on cherche à connaitre la couleur du triangle selon son nom

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                'appel fonction calcul de la couleur x puis y

                                couleur_triangle()

                                'si le triangle se superpose au triangle rouge

                                If (triangle56_3.Top - ctrl.Top <= 10 And triangle56_3.Top - ctrl.Top >= -10) And (((triangle56_3.Left) - (ctrl.Left - 30) <= 10) And ((triangle56_3.Left) - (ctrl.Left - 30) >= -10)) Then

                                    'on vérifie la couleur dans cette zone (moitie droite) (utilisation de l'ancien chiffre pour savoir si la couleur est dans la zone)

                                    'si ancien chiffre anciencouleur(ancien car triangle1_11 considéré comme le contact) =2ou4

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'passage pour chercher la couleur dans les chiffres

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of the first row,
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        'placement du rectangle a la place du triangle
                                        triangle56_3.Top = ctrl.Top
                                        ' The tile is moved to exactly the piece's Left - 30, so a
                                        ' piece at Left 100 puts it at Left 70, on the piece's
                                        ' Top.
                                        triangle56_3.Left = ctrl.Left - 30
                                        triangle56_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt, and this handler
                                        ' never sets it back to 0.
                                        gauche = 1
                                    Else
                                        ' A couleur outside 1 to 4 sends the drop back to
                                        ' triangle56_2's position before any further pass runs.
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next

            Next
            ' Left-neighbour pass: a laid piece at exactly the tile's Left - 30 on the same Top.
            ' Its key ends in d, only couleur 2 or 4 is accepted, and its number goes to chiffre3d
            ' for the second row.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'sujet: une couleur par chiffre
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (((triangle56_3.Left - 30) = ctrl2.Left) And (triangle56_3.Top = ctrl2.Top)) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            'passage pour chercher la couleur dans les chiffres

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'Pour le rectangle joint aux 3 (triangle 4,3) 
            If trg2 = 1 Then

                ' Same pass for a piece below as in the first attempt, exactly 53 pixels down at
                ' the same Left, filling chiffre4h and trh2.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'sujet: une couleur par chiffre
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle56_3.Top + 53 = ctrl3.Top) And (triangle56_3.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then

                                            'passage pour chercher la couleur dans les chiffres

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Overlap pass as in the first attempt, but here it runs only inside the second
            ' attempt, after its neighbour passes.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'car couleurnoire = trianglenoirc
                            If (ctrl4.Enabled = False) Then

                                If (triangle56_3.Top = ctrl4.Top) And (triangle56_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle56_3") Then
                                    triangle56_3.Enabled = True
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left

                                    triangle56_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'EXECUTE LA DEMANDE
            If trg2 = 1 Then
                ' The form rows for this attempt pair chiffre2g with chiffre1d, chiffre3d with
                ' chiffre1g, and chiffre4h with chiffre1b, using the same sign and ordering rules
                ' as the first attempt.
                Dim test2 = New calculseul()
                test2.Show()

                If operation = 1 Then
                    'formule a+b=c

                    test2.chiffre1.Text = chiffre2g
                    test2.chiffre2.Text = chiffre1d
                    test2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2g 8 and chiffre1d 3 the row reads 8 - 3; with 3 and 8 it reads
                    ' 8 - 3 as well.
                    If chiffre2g > chiffre1d Then
                        test2.chiffre1.Text = chiffre2g
                        test2.chiffre2.Text = chiffre1d
                    Else

                        test2.chiffre1.Text = chiffre1d
                        test2.chiffre2.Text = chiffre2g
                    End If
                    test2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        test2.chiffre1.Text = chiffre2g
                        test2.chiffre2.Text = chiffre1d
                    Else

                        test2.chiffre1.Text = chiffre1d
                        test2.chiffre2.Text = chiffre2g
                    End If
                    test2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        test2.chiffre1.Text = chiffre2g
                        test2.chiffre2.Text = chiffre1d
                    Else

                        test2.chiffre1.Text = chiffre1d
                        test2.chiffre2.Text = chiffre2g
                    End If
                    test2.signe1.Text = ":"

                End If

                If trd2 = 1 Then


                    If operation = 1 Then
                        test2.chiffre3.Text = chiffre3d
                        test2.chiffre4.Text = chiffre1g
                        test2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else

                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else

                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else

                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    'pour le rectangle joint aux 3


                    If operation = 1 Then
                        test2.chiffre5.Text = chiffre4h
                        test2.chiffre6.Text = chiffre1b
                        test2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    test2.chiffre3.Text = "/"
                    test2.chiffre4.Text = "/"
                    test2.resultat2.Text = "/"
                    test2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    test2.chiffre5.Text = "/"
                    test2.chiffre6.Text = "/"
                    test2.resultat3.Text = "/"
                    test2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    test2.total.Text = "/"
                    test2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    test2.m1.Text = nombrechiffre & " x"
                    test2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        test2.m3.Text = nombrechiffre & " x"
                        test2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        test2.m5.Text = nombrechiffre & " x"
                        test2.m6.Text = nombrechiffre & " x"
                    End If
                End If

                'fin calcul


            End If

        End If


        ' Third attempt, reached only when neither earlier attempt snapped: the tile is tested as
        ' lying about 53 pixels above a laid piece.
        If trg1 = 0 And trg2 = 0 Then 'pour faire apparaitre la haut
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    'sujet: une couleur par chiffre
                    triangle = "triangle" & a & "_" & b
                    ' A match needs the tile's Top - the piece's Top + 53 within 10 and the Lefts
                    ' within 10 of each other, so for a piece at Top 300 the tile's Top may be
                    ' from 237 to 257. The key ends in h, and only couleur 3 or 4 is accepted.
                    For Each ctrl In Panel1.Controls
                        'si un triangle a un nom
                        If ctrl.Name = triangle Then

                            'si le triangle est invisible et est à gauche du socle

                            If (ctrl.Enabled = False) And (ctrl.Top < (socle1.Top - triangle1_1.Height)) Then
                                'on cherche à connaitre la couleur du triangle selon son nom

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                'appel fonction calcul de la couleur x puis y


                                couleur_triangle()

                                'si le triangle se superpose au triangle rouge

                                If ((triangle56_3.Top - ctrl.Top + 53) <= 10 And (triangle56_3.Top - ctrl.Top + 53) >= -10) And ((triangle56_3.Left - ctrl.Left) <= 10 And (triangle56_3.Left - ctrl.Left) >= -10) Then

                                    'on vérifie la couleur dans cette zone (moitie droite) (utilisation de l'ancien chiffre pour savoir si la couleur est dans la zone)

                                    'si ancien chiffre anciencouleur(ancien car triangle1_11 considéré comme le contact) =2ou4

                                    If couleur = 3 Or couleur = 4 Then
                                        'passage pour chercher la couleur dans les chiffres


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        ' chiffre2h becomes the first operand of the first row,
                                        ' paired with chiffre1b.
                                        chiffre2h = chiffreh

                                        'placement du rectangle a la place du triangle
                                        triangle56_3.Top = ctrl.Top - 53
                                        ' The tile is placed exactly 53 pixels above the piece at
                                        ' the same Left, so a piece at Top 300 puts it at Top 247.
                                        triangle56_3.Left = ctrl.Left
                                        triangle56_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A couleur other than 3 or 4 sends the tile back to
                                        ' triangle56_2's position and ends the handler.
                                        triangle56_3.Top = triangle56_2.Top
                                        triangle56_3.Left = triangle56_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' Left-neighbour pass, as in the second attempt: exactly Left - 30 on the same Top, a
            ' key ending in d and couleur 2 or 4, filling chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'sujet: une couleur par chiffre
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle56_3.Left - 30 = ctrl2.Left) And (triangle56_3.Top = ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            'passage pour chercher la couleur dans les chiffres

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'Pour le rectangle joint aux 3 (triangle 4,3) 
            If trg3 = 1 Then

                ' Right-neighbour pass: exactly Left + 30 on the same Top, a key ending in g and
                ' any couleur from 1 to 4. It sets the same trd3 flag as the pass above.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'sujet: une couleur par chiffre
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle56_3.Left + 30 = ctrl3.Left) And (triangle56_3.Top = ctrl3.Top) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            'passage pour chercher la couleur dans les chiffres

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle56_3.Top = triangle56_2.Top
                                            triangle56_3.Left = triangle56_2.Left
                                            triangle56_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap pass as in the other attempts, rejecting a tile that now sits exactly on
            ' another laid piece.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            'car couleurnoire = trianglenoirc
                            If (ctrl4.Enabled = False) Then

                                If (triangle56_3.Top = ctrl4.Top) And (triangle56_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle56_3") Then
                                    triangle56_3.Enabled = True
                                    triangle56_3.Top = triangle56_2.Top
                                    triangle56_3.Left = triangle56_2.Left

                                    triangle56_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'EXECUTE LA DEMANDE
            If trg3 = 1 Then
                ' The first row pairs chiffre2h with chiffre1b and the second row pairs chiffre3d
                ' with chiffre1g, with the same sign and ordering rules as before.
                Dim test2 = New calculseul()
                test2.Show()


                If operation = 1 Then
                    'formule a+b=c

                    test2.chiffre1.Text = chiffre2h
                    test2.chiffre2.Text = chiffre1b
                    test2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        test2.chiffre1.Text = chiffre2h
                        test2.chiffre2.Text = chiffre1b
                    Else

                        test2.chiffre1.Text = chiffre1b
                        test2.chiffre2.Text = chiffre2h
                    End If
                    test2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        test2.chiffre1.Text = chiffre2h
                        test2.chiffre2.Text = chiffre1b
                    Else

                        test2.chiffre1.Text = chiffre1b
                        test2.chiffre2.Text = chiffre2h
                    End If
                    test2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        test2.chiffre1.Text = chiffre2h
                        test2.chiffre2.Text = chiffre1b
                    Else

                        test2.chiffre1.Text = chiffre1b
                        test2.chiffre2.Text = chiffre2h
                    End If
                    test2.signe1.Text = ":"

                End If
                ' The second row is turned on by trd3, which either of the two side passes may
                ' have set.
                If trd3 = 1 Then

                    If operation = 1 Then

                        test2.chiffre3.Text = chiffre3d
                        test2.chiffre4.Text = chiffre1g
                        test2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else
                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else
                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else
                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    'pour le rectangle joint aux 3

                    If operation = 1 Then

                        test2.chiffre5.Text = chiffre4h
                        test2.chiffre6.Text = chiffre1b
                        test2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then

                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then
                    test2.chiffre3.Text = "/"
                    test2.chiffre4.Text = "/"
                    test2.resultat2.Text = "/"
                    test2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    test2.chiffre5.Text = "/"
                    test2.chiffre6.Text = "/"
                    test2.resultat3.Text = "/"
                    test2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    test2.total.Text = "/"
                    test2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    test2.m1.Text = nombrechiffre & " x"
                    test2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        test2.m3.Text = nombrechiffre & " x"
                        test2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        test2.m5.Text = nombrechiffre & " x"
                        test2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If


        'POUR LE COMPTEUR

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter rises by one for each release that snapped in any attempt; releases that
            ' hit an Exit Sub never reach this line. compteurtriangle is converted to text for
            ' compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        'pour remettre a 0 le rectangle
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' A release that neither snapped nor was rejected returns the tile to triangle56_2's
            ' position, the same spot that every rejection uses.
            triangle56_3.Top = triangle56_2.Top
            triangle56_3.Left = triangle56_2.Left
        End If

    End Sub


End Class
