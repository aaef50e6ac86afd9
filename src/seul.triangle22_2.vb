' Handles the release of the draggable piece triangle22_2 on Panel1 and tries to dock it against a
' placed (disabled) odd-numbered triangle. It tries three arrangements in turn: that triangle 30
' px to its left, then 30 px to its right, then 53 px above it, stopping at the first that docks.
' Each side it looks at is named "coul" + control suffix + side letter, passed to
' couleur_triangle() and chiffrage(), and judged by couleur, chiffred, chiffreg or chiffreb read
' after those calls. Once docked, the two remaining sides are checked the same way. A colour
' mismatch, or an even-numbered piece on the same spot, sends triangle22_2 back onto
' triangle22_1's position and ends the handler; otherwise a calculseul form is filled with up to
' three number pairs and compteurtriangle goes up.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle22_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_2.MouseUpEvent
        ' Button 2 swaps in triangle22_3 and brings it to the front, and the handler leaves, so no
        ' check below runs on triangle22_2's position.
        If e.button = 2 Then
            triangle22_2.Visible = False
            triangle22_3.Visible = True
            triangle22_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a release with any other button except 2 still
        ' runs all the docking checks below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every flag is reset on each release. For the left-neighbour, right-neighbour and
        ' from-below arrangements (1, 2, 3), trg marks the docking side and trd and trh mark the
        ' two follow-up sides.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The three side values of this piece: 6 on its g side, 2 on its d side, 5 on its h side.
        ' Each is paired with the touching side of a neighbour when the calculseul form is filled.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 5
        'debut*****un seule calcul **** les deux triangles droites sont superposés 
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is how a docked piece is marked
                        ' below. triangle22_2 must also be higher than socle1.Top minus one
                        ' triangle1_1 height; with socle1.Top 400 and a height of 50, a Top of 360
                        ' skips every candidate.
                        If ctrl.Enabled = False And triangle22_2.Top < (socle1.Top - triangle1_1.Height) Then 'condition de présence des deux triangles superposés faire test a part
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' triangle12_5 gives coul12_5d. The d suffix picks the candidate's
                            ' side that faces this piece's g side; couleur is read by the test
                            ' below after couleur_triangle() runs.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The window accepts triangle22_2 within 10 px vertically of the
                            ' candidate and within 10 px of a spot 30 px right of it, so the
                            ' candidate becomes its left neighbour. Example: candidate at Top 100,
                            ' Left 110 and piece at Top 108, Left 141 give differences 8 and 1, so
                            ' the piece snaps to Top 100, Left 140.
                            If (triangle22_2.Top - ctrl.Top) <= 10 And (triangle22_2.Top - ctrl.Top) >= -10 And (triangle22_2.Left - (ctrl.Left + 30)) <= 10 And (triangle22_2.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only colour codes 1 and 4 are accepted on a d side. A candidate
                                ' inside the window with any other code rejects the drop outright
                                ' instead of being skipped.
                                If (couleur = 1 Or couleur = 4) Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage() is called with the side name in chiffre, and
                                    ' chiffred is read afterwards as that side's number; it
                                    ' becomes the neighbour half of the first pair.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact coordinates matter because the follow-up checks and
                                    ' the overlap check compare positions with =, not with a
                                    ' tolerance. Disabling the piece is what makes it count as
                                    ' placed when other pieces are dropped later.
                                    triangle22_2.Top = ctrl.Top
                                    triangle22_2.Left = ctrl.Left + 30
                                    triangle22_2.Enabled = False
                                    trg1 = 1 'indique la presence de trg
                                Else
                                    ' A wrong colour puts the piece back on triangle22_1's
                                    ' position and leaves, so the right-neighbour and from-below
                                    ' arrangements are not tried for this release.
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'test la présence d' un t au dessus du grand triangle rouge 
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix selects the candidate's left side, the one touching
                                ' triangle22_2's right side in this layout.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works because triangle22_2 was snapped above. A
                                ' neighbour off by even 1 px is ignored rather than rejected, and
                                ' its row stays empty.
                                If (triangle22_2.Left + 30) = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 is needed on a g side. Otherwise the dock is
                                    ' undone: the piece is moved back and re-enabled, because
                                    ' docking had set Enabled to False.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        triangle22_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'test la présence d' un tb au dessous du grand triangle rouge 
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: triangle22_2 snapped to Top 153, Left 80 matches a
                                ' placed piece at Top 100, Left 80.
                                If (triangle22_2.Top - 53) = ctrl3.Top And triangle22_2.Left = ctrl3.Left Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        triangle22_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'Si +  un T autour du triangle 2 rouge dévifilage: cette boucle se divise en deux pour plus de clarté 
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls 'enabled T
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If ((triangle22_2.Top = ctrl4.Top) And (triangle22_2.Left = ctrl4.Left)) And Not (ctrl4.Name = "triangle22_2") Then
                                triangle22_2.Enabled = True
                                triangle22_2.Top = triangle22_1.Top
                                triangle22_2.Left = triangle22_1.Left
                                triangle22_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This is reached only when no rejection above has ended the handler, so the form opens
        ' only after all tests have passed. Each accepted drop shows its own new calculseul
        ' instance, starts Timer2 and sets valide to "1".
        If trg1 = 1 Then 'la boucle dernier dévérif si un T est contre le trg 
            Dim calculsl As calculseul = New calculseul()
            calculsl.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' The first row pairs the left neighbour's d number with this piece's g value 6.
            ' Operation 1 keeps the neighbour first, 2 and 4 put the larger value first, 3 picks
            ' the order at random, and any other value leaves the row's labels untouched.
            If operation = 1 Then 'grand T rouge et plus 
                calculsl.chiffre1.Text = chiffre2d
                calculsl.chiffre2.Text = chiffre1g
                calculsl.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d 3 against chiffre1g 6: 3 > 6 is false, so the row reads 6 - 3
                ' and the difference is not negative. Equal values take the Else branch, which
                ' shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calculsl.chiffre1.Text = chiffre2d
                    calculsl.chiffre2.Text = chiffre1g
                Else
                    calculsl.chiffre1.Text = chiffre1g
                    calculsl.chiffre2.Text = chiffre2d
                End If
                calculsl.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2. For
                ' example, Rnd 0.7 gives Int(2.4) = 2, which puts this piece's value first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculsl.chiffre1.Text = chiffre2d
                    calculsl.chiffre2.Text = chiffre1g
                Else
                    calculsl.chiffre1.Text = chiffre1g
                    calculsl.chiffre2.Text = chiffre2d
                End If
                calculsl.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its pair by size exactly as subtraction does, larger value on
                ' the left of ":".
                If chiffre2d > chiffre1g Then
                    calculsl.chiffre1.Text = chiffre2d
                    calculsl.chiffre2.Text = chiffre1g
                Else
                    calculsl.chiffre1.Text = chiffre1g
                    calculsl.chiffre2.Text = chiffre2d
                End If
                calculsl.signe1.Text = ":"

            End If

            ' The second row is filled only if the right neighbour docked. Its g number chiffre3g
            ' faces this piece's d value 2, with the same ordering rules per operation as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then 'grand T rouge et plus 
                    calculsl.chiffre3.Text = chiffre3g
                    calculsl.chiffre4.Text = chiffre1d
                    calculsl.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculsl.chiffre3.Text = chiffre3g
                        calculsl.chiffre4.Text = chiffre1d
                    Else
                        calculsl.chiffre3.Text = chiffre1d
                        calculsl.chiffre4.Text = chiffre3g
                    End If
                    calculsl.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' A fresh random draw per row, so the two factors of each row can end up in
                    ' different orders.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsl.chiffre3.Text = chiffre3g
                        calculsl.chiffre4.Text = chiffre1d
                    Else
                        calculsl.chiffre3.Text = chiffre1d
                        calculsl.chiffre4.Text = chiffre3g
                    End If
                    calculsl.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculsl.chiffre3.Text = chiffre3g
                        calculsl.chiffre4.Text = chiffre1d
                    Else
                        calculsl.chiffre3.Text = chiffre1d
                        calculsl.chiffre4.Text = chiffre3g
                    End If
                    calculsl.signe2.Text = ":"

                End If

            End If

            ' The third row is filled only if the piece above docked. Its b number chiffre4b faces
            ' this piece's h value 5.
            If trh1 = 1 Then
                If operation = 1 Then 'grand T rouge et plus 
                    calculsl.chiffre5.Text = chiffre4b
                    calculsl.chiffre6.Text = chiffre1h
                    calculsl.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculsl.chiffre5.Text = chiffre4b
                        calculsl.chiffre6.Text = chiffre1h
                    Else
                        calculsl.chiffre5.Text = chiffre1h
                        calculsl.chiffre6.Text = chiffre4b
                    End If
                    calculsl.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsl.chiffre5.Text = chiffre4b
                        calculsl.chiffre6.Text = chiffre1h
                    Else
                        calculsl.chiffre5.Text = chiffre1h
                        calculsl.chiffre6.Text = chiffre4b
                    End If
                    calculsl.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculsl.chiffre5.Text = chiffre4b
                        calculsl.chiffre6.Text = chiffre1h
                    Else
                        calculsl.chiffre5.Text = chiffre1h
                        calculsl.chiffre6.Text = chiffre4b
                    End If
                    calculsl.signe3.Text = ":"

                End If

            End If
            'enlevage des divers petits triangles 
            If trd1 = 0 Then
                calculsl.chiffre3.Text = "/"
                calculsl.chiffre4.Text = "/"
                calculsl.resultat2.Text = "/"
                calculsl.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculsl.chiffre5.Text = "/"
                calculsl.chiffre6.Text = "/"
                calculsl.resultat3.Text = "/"
                calculsl.resultat3.Enabled = False
            End If
            ' With only the first pair present, the total control is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculsl.total.Text = "/"
                calculsl.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each shown row get nombrechiffre followed
            ' by " x". Rows for absent neighbours keep their labels.
            If chiffremultiple = 1 Then
                calculsl.m1.Text = nombrechiffre & " x"
                calculsl.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculsl.m3.Text = nombrechiffre & " x"
                    calculsl.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculsl.m5.Text = nombrechiffre & " x"
                    calculsl.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Pass 2 runs only when pass 1 found no left neighbour. It mirrors pass 1, with the
        ' candidate on the other side of the piece.
        If trg1 = 0 Then 'on la fais dans un sens puis on les fait dans l' autre sens
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_2.Top < (socle1.Top - triangle1_1.Height) Then 'condition de présence des deux triangles superposés faire test a part
                                ' Here the candidate's g side is looked up, because it faces this
                                ' piece's d side.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is centred 30 px left of the candidate, so
                                ' triangle22_2 docks as its left neighbour; a candidate at Left
                                ' 200 places the piece at Left 170.
                                If (triangle22_2.Top - ctrl.Top) <= 10 And (triangle22_2.Top - ctrl.Top) >= -10 And (triangle22_2.Left - (ctrl.Left - 30)) <= 10 And (triangle22_2.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' Colour 3 or 4 is accepted on a g side, the same rule used
                                    ' for g sides in pass 1.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_2.Top = ctrl.Top
                                        triangle22_2.Left = ctrl.Left - 30
                                        triangle22_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass, when the piece docks to
                                        ' the left of its neighbour; nothing in this handler
                                        ' resets it.
                                        gauche = 1 'indique la presence de trg
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'test la présence d' un t au dessus du grand triangle rouge 
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle22_2.Left - 30) = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'test la présence d' un tb au dessous du grand triangle rouge 
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle22_2.Top - 53) = ctrl3.Top And triangle22_2.Left = ctrl3.Left Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '2e boucle test si  un T autour du triangle 2 rouge dévifilage 
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls 'enabled T
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle22_2.Top = ctrl4.Top) And (triangle22_2.Left = ctrl4.Left)) And Not (ctrl4.Name = "triangle22_2") Then
                                    triangle22_2.Enabled = True
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    triangle22_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for pass 2: the first row pairs chiffre2g with this piece's d value 2, the
            ' second pairs chiffre3d with g value 6, and the third pairs chiffre4b with h value 5.
            If trg2 = 1 Then 'la boucle dernier dévérif si un T est contre le trg2 
                Dim calculsd As calculseul = New calculseul()
                calculsd.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculsd.chiffre1.Text = chiffre2g
                    calculsd.chiffre2.Text = chiffre1d
                    calculsd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculsd.chiffre1.Text = chiffre2g
                        calculsd.chiffre2.Text = chiffre1d
                    Else
                        calculsd.chiffre1.Text = chiffre1d
                        calculsd.chiffre2.Text = chiffre2g
                    End If
                    calculsd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The random order for multiplication is drawn per row, as in pass 1.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsd.chiffre1.Text = chiffre2g
                        calculsd.chiffre2.Text = chiffre1d
                    Else
                        calculsd.chiffre1.Text = chiffre1d
                        calculsd.chiffre2.Text = chiffre2g
                    End If
                    calculsd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculsd.chiffre1.Text = chiffre2g
                        calculsd.chiffre2.Text = chiffre1d
                    Else
                        calculsd.chiffre1.Text = chiffre1d
                        calculsd.chiffre2.Text = chiffre2g
                    End If
                    calculsd.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then 'grand T rouge et plus 
                        calculsd.chiffre3.Text = chiffre3d
                        calculsd.chiffre4.Text = chiffre1g
                        calculsd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsd.chiffre3.Text = chiffre3d
                            calculsd.chiffre4.Text = chiffre1g
                        Else
                            calculsd.chiffre3.Text = chiffre1g
                            calculsd.chiffre4.Text = chiffre3d
                        End If
                        calculsd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsd.chiffre3.Text = chiffre3d
                            calculsd.chiffre4.Text = chiffre1g
                        Else
                            calculsd.chiffre3.Text = chiffre1g
                            calculsd.chiffre4.Text = chiffre3d
                        End If
                        calculsd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsd.chiffre3.Text = chiffre3d
                            calculsd.chiffre4.Text = chiffre1g
                        Else
                            calculsd.chiffre3.Text = chiffre1g
                            calculsd.chiffre4.Text = chiffre3d
                        End If
                        calculsd.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then 'grand T rouge et plus 
                        calculsd.chiffre5.Text = chiffre4b
                        calculsd.chiffre6.Text = chiffre1h
                        calculsd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculsd.chiffre5.Text = chiffre4b
                            calculsd.chiffre6.Text = chiffre1h
                        Else
                            calculsd.chiffre5.Text = chiffre1h
                            calculsd.chiffre6.Text = chiffre4b
                        End If
                        calculsd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsd.chiffre5.Text = chiffre4b
                            calculsd.chiffre6.Text = chiffre1h
                        Else
                            calculsd.chiffre5.Text = chiffre1h
                            calculsd.chiffre6.Text = chiffre4b
                        End If
                        calculsd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculsd.chiffre5.Text = chiffre4b
                            calculsd.chiffre6.Text = chiffre1h
                        Else
                            calculsd.chiffre5.Text = chiffre1h
                            calculsd.chiffre6.Text = chiffre4b
                        End If
                        calculsd.signe3.Text = ":"
                    End If

                End If

                ' As in pass 1, rows for neighbours that were not found are set to "/" and their
                ' result controls disabled.
                If trd2 = 0 Then
                    calculsd.chiffre3.Text = "/"
                    calculsd.chiffre4.Text = "/"
                    calculsd.resultat2.Text = "/"
                    calculsd.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculsd.chiffre5.Text = "/"
                    calculsd.chiffre6.Text = "/"
                    calculsd.resultat3.Text = "/"
                    calculsd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculsd.total.Text = "/"
                    calculsd.total.Enabled = False
                End If
                ' The m labels follow the same rule as in pass 1, limited to the rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    calculsd.m1.Text = nombrechiffre & " x"
                    calculsd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculsd.m3.Text = nombrechiffre & " x"
                        calculsd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculsd.m5.Text = nombrechiffre & " x"
                        calculsd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Pass 3 is tried only when neither side-by-side dock happened: the candidate sits above,
        ' and triangle22_2 is dropped under it.
        If trg1 = 0 And trg2 = 0 Then
            'de bas en haut
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_2.Top < (socle1.Top - triangle1_1.Height) Then 'condition de présence des deux triangles superposés faire test a part
                                ' The candidate's b side is looked up, because it faces this
                                ' piece's h side.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is centred 53 px below the candidate at the same
                                ' Left. A candidate at Top 100, Left 80 and the piece at Top 160,
                                ' Left 75 give differences 7 and -5, so the piece snaps to Top
                                ' 153, Left 80.
                                If (triangle22_2.Top - ctrl.Top - 53) <= 10 And (triangle22_2.Top - ctrl.Top - 53) >= -10 And (triangle22_2.Left - ctrl.Left) <= 10 And (triangle22_2.Left - ctrl.Left) >= -10 Then
                                    ' Colour 2 or 4 is required on the b side, the same rule as
                                    ' the from-above follow-ups in passes 1 and 2.
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle22_2.Top = ctrl.Top + 53
                                        triangle22_2.Left = ctrl.Left
                                        triangle22_2.Enabled = False
                                        trg3 = 1 'indique la presence de trg
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'test la présence d' un t au dessus du grand triangle rouge 
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle22_2.Left - 30) = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'test la présence d' un tb au dessous du grand triangle rouge 
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' The right neighbour's left edge must be exactly 30 px past
                                    ' this piece's Left on the same row.
                                    If (triangle22_2.Left + 30) = ctrl3.Left And triangle22_2.Top = ctrl3.Top Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'Si +  un T autour du triangle 2 rouge dévifilage: cette boucle se divise en deux pour plus de clarté 
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls 'enabled T
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle22_2.Top = ctrl4.Top) And (triangle22_2.Left = ctrl4.Left)) And Not (ctrl4.Name = "triangle22_2") Then
                                    triangle22_2.Enabled = True
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    triangle22_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for pass 3: the first row pairs chiffre2b with h value 5, the second pairs
            ' chiffre3d with g value 6, and the third pairs chiffre4g with d value 2.
            If trg3 = 1 Then 'la boucle dernier dévérif si un T est contre le trg 
                Dim calculsh As calculseul = New calculseul()
                calculsh.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then 'grand T rouge et plus 
                    calculsh.chiffre1.Text = chiffre2b
                    calculsh.chiffre2.Text = chiffre1h
                    calculsh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculsh.chiffre1.Text = chiffre2b
                        calculsh.chiffre2.Text = chiffre1h
                    Else
                        calculsh.chiffre1.Text = chiffre1h
                        calculsh.chiffre2.Text = chiffre2b
                    End If
                    calculsh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsh.chiffre1.Text = chiffre2b
                        calculsh.chiffre2.Text = chiffre1h
                    Else
                        calculsh.chiffre1.Text = chiffre1h
                        calculsh.chiffre2.Text = chiffre2b
                    End If
                    calculsh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculsh.chiffre1.Text = chiffre2b
                        calculsh.chiffre2.Text = chiffre1h
                    Else
                        calculsh.chiffre1.Text = chiffre1h
                        calculsh.chiffre2.Text = chiffre2b
                    End If
                    calculsh.signe1.Text = ":"
                End If
                ' The second row uses the left neighbour's d number against this piece's g value,
                ' with the same ordering rules per operation.
                If trd3 = 1 Then
                    If operation = 1 Then 'grand  
                        calculsh.chiffre3.Text = chiffre3d
                        calculsh.chiffre4.Text = chiffre1g
                        calculsh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsh.chiffre3.Text = chiffre3d
                            calculsh.chiffre4.Text = chiffre1g
                        Else
                            calculsh.chiffre3.Text = chiffre1g
                            calculsh.chiffre4.Text = chiffre3d
                        End If
                        calculsh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsh.chiffre3.Text = chiffre3d
                            calculsh.chiffre4.Text = chiffre1g
                        Else
                            calculsh.chiffre3.Text = chiffre1g
                            calculsh.chiffre4.Text = chiffre3d
                        End If
                        calculsh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsh.chiffre3.Text = chiffre3d
                            calculsh.chiffre4.Text = chiffre1g
                        Else
                            calculsh.chiffre3.Text = chiffre1g
                            calculsh.chiffre4.Text = chiffre3d
                        End If
                        calculsh.signe2.Text = ":"
                    End If
                End If
                ' The third row here comes from the right neighbour, not from a piece above as in
                ' passes 1 and 2.
                If trh3 = 1 Then
                    If operation = 1 Then 'grand T rouge et plus 
                        calculsh.chiffre5.Text = chiffre4g
                        calculsh.chiffre6.Text = chiffre1d
                        calculsh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculsh.chiffre5.Text = chiffre4g
                            calculsh.chiffre6.Text = chiffre1d
                        Else
                            calculsh.chiffre5.Text = chiffre1d
                            calculsh.chiffre6.Text = chiffre4g
                        End If
                        calculsh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsh.chiffre5.Text = chiffre4g
                            calculsh.chiffre6.Text = chiffre1d
                        Else
                            calculsh.chiffre5.Text = chiffre1d
                            calculsh.chiffre6.Text = chiffre4g
                        End If
                        calculsh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculsh.chiffre5.Text = chiffre4g
                            calculsh.chiffre6.Text = chiffre1d
                        Else
                            calculsh.chiffre5.Text = chiffre1d
                            calculsh.chiffre6.Text = chiffre4g
                        End If
                        calculsh.signe3.Text = ":"
                    End If

                End If

                'enlevage des divers petits triangles 
                If trd3 = 0 Then
                    calculsh.chiffre3.Text = "/"
                    calculsh.chiffre4.Text = "/"
                    calculsh.resultat2.Text = "/"
                    calculsh.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculsh.chiffre5.Text = "/"
                    calculsh.chiffre6.Text = "/"
                    calculsh.resultat3.Text = "/"
                    calculsh.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculsh.total.Text = "/"
                    calculsh.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculsh.m1.Text = nombrechiffre & " x"
                    calculsh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculsh.m3.Text = nombrechiffre & " x"
                        calculsh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculsh.m5.Text = nombrechiffre & " x"
                        calculsh.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No pass docked, so the piece goes back on triangle22_1's position. Rejections have
        ' already left the handler, so this is reached only when no candidate was caught by any
        ' window.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_2.Top = triangle22_1.Top
            triangle22_2.Left = triangle22_1.Left
        End If
        ' Passes 2 and 3 run only when the earlier flags are 0, so at most one trg flag is set and
        ' each accepted drop adds exactly 1 to compteurtriangle, which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
