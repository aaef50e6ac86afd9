' Handles the release of the draggable piece triangle32_2 on a board of triangle controls in
' Panel1. It tries to snap the piece to the right of an already placed (disabled) anchor piece,
' then to its left, then 53 pixels below it, and it tries each later placement only if the earlier
' ones failed. Once an anchor is found, the piece's other sides are tested against exact
' neighbours, and each touching side must carry an accepted colour code. Colours and numbers are
' read through shared fields: a key such as coul5_3d goes into couleur1 or chiffre,
' couleur_triangle or chiffrage is called, and then couleur or chiffred, chiffreg or chiffreb is
' read. An accepted drop opens a calculseul exercise form and raises compteurtriangle; a rejected
' one puts the piece back at triangle32_1's position.
Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' Runs on every mouse release over the piece. The right button swaps pieces and stops. Any
    ''' other button, not only the left one, goes through the placement logic, which uses
    ''' triangle32_1's current position as the home spot to return to on rejection.
    ''' </summary>
    Private Sub triangle32_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_2.MouseUpEvent
        ' On a right-click, triangle32_3 is shown in front and this piece is hidden; positions,
        ' flags and the counter stay as they were.
        If e.button = 2 Then
            triangle32_2.Visible = False
            triangle32_3.Visible = True
            triangle32_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button ends the drag flag, but the rest of the method runs for any
        ' non-right button.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are cleared on every drop. trgN records that placement N (1 right of an
        ' anchor, 2 left of it, 3 below it) found its anchor, and trdN and trhN record that its
        ' second and third contacts were found. Together they decide which form rows are filled
        ' and which are greyed out.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own left, right and top numbers are fixed at 1. Each one becomes the
        ' partner operand of whatever neighbour touches that side; for example, a neighbour's
        ' right number 7 meeting the left side gives the pair 7 and 1.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1

        ' on vérifie si il est lui appartient à la première rangée de triangle. Pour cela, il est exclue s'il a la même ordonnée que son lot de socle. comme le lot de socle est non cliquable et invisible, le triangle ne doit pas être en dessous. On teste donc : si il et présent et s'emboitent. il faut que sa position soit inférieure à la position du socle -.triangle1.height (position voulue du triangle).
        'trg1 si le triangle de dessus est placé sur celui ci 
        ' on vérifie s'il y a un triangle à droite. A droite car il doit être derrière. C'est pourquoi sa forme est différente 



        For a = 1 To 61
            ' First placement: find a placed piece with an odd suffix 1, 3 or 5 that this piece
            ' can sit to the right of. Each of the 183 built names (61 x 3) is matched by scanning
            ' all of Panel1.Controls, so a name with no control is simply skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed anchors. The piece's Top must
                        ' also be strictly less than socle1.Top - triangle1_1.Height; at or below
                        ' that height, no anchor is considered and this placement fails.
                        If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_5 gives the key coul12_5d, the anchor's right-side colour
                            ' key. couleur is tested after couleur_triangle returns, and it is
                            ' refreshed for every candidate, even one out of range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is 10 on each axis around the spot 30 to the right of
                            ' the anchor. An anchor at Left 100 and Top 200 accepts drops with
                            ' Left 120 to 140 and Top 190 to 210.
                            If triangle32_2.Top - ctrl.Top <= 10 And triangle32_2.Top - ctrl.Top >= -10 And triangle32_2.Left - (ctrl.Left + 30) <= 10 And triangle32_2.Left - (ctrl.Left + 30) >= -10 Then   'si le triangle est lâché au bon endroit, par rapport au triangle invisible qui lui sers de repère dans l'espace.
                                ' Colour codes 1 and 4 are accepted on the anchor's right side.
                                ' Any other code within range rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The same key then fetches the anchor's right-side number
                                    ' through chiffrage. It is kept as chiffre2d for the first
                                    ' form row, opposite this piece's left number.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact spot and is disabled so that it
                                    ' counts as placed. The neighbour tests below compare exact
                                    ' coordinates and depend on this snap. The scan still runs
                                    ' over the remaining names.
                                    triangle32_2.Top = ctrl.Top
                                    triangle32_2.Left = ctrl.Left + 30
                                    triangle32_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left

                                    ' Exit Sub here skips the neighbour tests, the overlap guard,
                                    ' the other two placements and the counter.
                                    Exit Sub

                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Second contact: an exact neighbour 30 to the right at the same Top. Its left-side key
        ' (suffix g) must have colour 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' No tolerance is applied here, which works only because the piece
                                ' was snapped above. A piece at Left 130 matches a neighbour at
                                ' Left 160.
                                If triangle32_2.Left + 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
                                    ' A wrong colour on this side undoes the whole drop, including
                                    ' the anchor snap: the piece goes home and becomes draggable
                                    ' again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left number is paired with this piece's
                                        ' right number, chiffre1d, in the second form row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        triangle32_2.Enabled = True
                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Third contact: a piece exactly 53 above at the same Left. Its bottom-side key (suffix b)
        ' must have colour 2 or 4, and its number is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A piece at Top 300 matches a neighbour at Top 247 with the same
                                ' Left.
                                If triangle32_2.Top - 53 = ctrl3.Top And triangle32_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        triangle32_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: if a placed piece with an even suffix 2, 4 or 6 sits at exactly this
        ' position, the drop is undone. This piece's own name has an even suffix, so it is
        ' excluded by name; otherwise it would match itself once disabled. The guard runs even
        ' when no anchor was found, and its Exit Sub also skips the later placements.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle32_2" Then   'ajout de cette condition car sinon fausse la validation
                                triangle32_2.Enabled = True
                                triangle32_2.Top = triangle32_1.Top
                                triangle32_2.Left = triangle32_1.Left
                                triangle32_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Builds the exercise for the right placement. The first row always exists; the second and
        ' third rows are filled only when trd1 or trh1 is set and are greyed out further down
        ' otherwise.
        If trg1 = 1 Then

            ' A new form is created and shown on every accepted drop. Show does not wait, so its
            ' boxes are filled right after it appears; the local reference is never read again in
            ' this method.
            Dim calcul1 As New calculseul
            calcul1.Show()

            ' operation picks the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. Any other value leaves the operands and signs as the form starts.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction and division, the value that compares greater goes first.
                ' chiffre2d 7 against chiffre1g 1 shows 7 - 1, while 0 against 1 shows 1 - 0.
                ' Equal values take the Else branch, which displays the same thing.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication only randomises the operand order. Rnd returns a value in [0,1),
                ' so Int(2 * Rnd() + 1) is 1 or 2: Rnd 0.3 gives 1.6 and then 1, and Rnd 0.7 gives
                ' 2.4 and then 2.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = ":"
            End If

            ' Second row: the right neighbour's left number against this piece's right number,
            ' ordered by the same rules for each operation.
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
                    ' Each row reseeds and draws its own order, so two multiplication rows of one
                    ' form can be ordered differently.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' Third row: the upper piece's bottom number against this piece's top number.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A missing contact shows "/" in its operands and its result box, and the result box
            ' is disabled so that nothing can be typed there.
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
            ' The total is greyed out when only the anchor row exists.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every operand of a filled row gets the prefix
            ' nombrechiffre followed by x; for example, nombrechiffre 3 shows "3 x". Rows marked
            ' "/" keep their labels unchanged.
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


        ' Second placement, tried only when no right-of-anchor spot matched: the piece may sit 30
        ' to the left of an anchor. It is read through the anchor's left side (suffix g), which
        ' needs colour 3 or 4; any other colour within range sends the piece home.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on ctrl.Left - 30: an anchor at Left 100
                                ' accepts drops with Left 60 to 80 and Top within 10 of its own.
                                If triangle32_2.Top - ctrl.Top <= 10 And triangle32_2.Top - ctrl.Top >= -10 And triangle32_2.Left - (ctrl.Left - 30) <= 10 And triangle32_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle32_2.Top = ctrl.Top
                                        triangle32_2.Left = ctrl.Left - 30
                                        triangle32_2.Enabled = False
                                        trg2 = 1
                                        ' gauche records a left-side placement; this method does
                                        ' not read it afterwards.
                                        gauche = 1
                                    Else
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This mirrors the first placement: a neighbour exactly 30 further left, whose right
            ' side (suffix d) needs colour 1 or 4, is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle32_2.Left - 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The upper piece is tested exactly as in the first placement and writes the same
            ' field, chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle32_2.Top - 53 = ctrl3.Top And triangle32_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard; it also runs when this placement found no anchor,
            ' and a hit skips the third placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle32_2" Then   'ajout de cette condition car sinon fausse la validation
                                    triangle32_2.Enabled = True
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left
                                    triangle32_2.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Form for the left placement: the anchor's left number against chiffre1d, the left
            ' neighbour's right number against chiffre1g, and the upper piece's bottom number
            ' against chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The same greying rules as the first form apply here, keyed on trd2 and trh2.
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


        ' Third placement, tried only when neither side placement matched: the piece may sit 53
        ' below an anchor at the same Left. It is read through the anchor's bottom side (suffix
        ' b), which needs colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle32_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is 10 around Top = anchor Top + 53 and Left =
                                ' anchor Left. An anchor at Top 200 and Left 100 accepts Top 243
                                ' to 263 and Left 90 to 110.
                                If triangle32_2.Top - ctrl.Top - 53 <= 10 And triangle32_2.Top - ctrl.Top - 53 >= -10 And triangle32_2.Left - ctrl.Left <= 10 And triangle32_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to the exact spot below the anchor, and
                                        ' the exact neighbour tests that follow measure from here.
                                        triangle32_2.Top = ctrl.Top + 53
                                        triangle32_2.Left = ctrl.Left
                                        triangle32_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle32_2.Top = triangle32_1.Top
                                        triangle32_2.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Both extra contacts of this placement are horizontal. A neighbour 30 to the left,
            ' read through its right side (colour 1 or 4), sets trd3; one 30 to the right, read
            ' through its left side (colour 3 or 4), sets trh3. Here trh3 therefore means a right
            ' neighbour, not an upper one.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A piece at Left 130 matches a neighbour at Left 100 with the
                                    ' same Top.
                                    If triangle32_2.Left - 30 = ctrl2.Left And triangle32_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact test 30 to the right at the same Top; the matched
                                    ' number goes to chiffre4g.
                                    If triangle32_2.Left + 30 = ctrl3.Left And triangle32_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle32_2.Top = triangle32_1.Top
                                            triangle32_2.Left = triangle32_1.Left
                                            triangle32_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard, run after the below placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle32_2.Top = ctrl4.Top And triangle32_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle32_2" Then   'ajout de cette condition car sinon fausse la validation
                                    triangle32_2.Enabled = True
                                    triangle32_2.Top = triangle32_1.Top
                                    triangle32_2.Left = triangle32_1.Left
                                    triangle32_2.Enabled = True
                                    Exit Sub
                                End If
                            End If


                        End If
                    Next
                Next
            Next

            ' Here the first row is the anchor above: its bottom number against this piece's top
            ' number, chiffre1h.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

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
                    mul = Int(2 * Rnd() + 1)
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

                ' Second row: the left neighbour's right number against chiffre1g.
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
                ' Third row: the right neighbour's left number against chiffre1d.
                If trh3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The greying rules are as before, keyed on trd3 and trh3.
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
        ' No placement found an in-range anchor, so the piece returns home. Enabled was never
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_2.Top = triangle32_1.Top
            triangle32_2.Left = triangle32_1.Left
        End If

        ' At most one placement can succeed, since each later one needs the earlier flags to be 0.
        ' The counter therefore rises by exactly one for each accepted drop, and compteur shows
        ' it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
