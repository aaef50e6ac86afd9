' Handles the release of the draggable triangle25_3 piece on Panel1. A right click swaps it for
' triangle25_4; any other release tries to lock it against a piece that is already placed and then
' opens a calculation sheet. Three placements are tried in order (to the right of a placed piece,
' to its left, then above it), and each later one runs only when the earlier ones matched nothing.
' After a snap, the exactly adjacent placed pieces are checked: each touching side's colour code
' must be accepted, and chiffrage supplies the numbers that fill the rows of a new calculseul
' form. A mismatch or overlap sends the piece back to triangle25_2's position and leaves early,
' while a successful placement bumps the counter shown in compteur.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    
    Private Sub triangle25_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_3.MouseUpEvent

    ' Button 2 is the right button. It swaps the visible piece for triangle25_4, and the fit tests
    ' below do not run on triangle25_3.
    If e.button = 2 Then

            ' Only visibility and z-order change here. No coordinates are copied from
            ' triangle25_3, so triangle25_4 appears wherever it already sits.
            triangle25_3.Visible = False
            triangle25_4.Visible = True
            triangle25_4.BringToFront()
            Return

        End If

        ' Button 1 ends the drag by clearing _mouseDown. Any button other than 1 or 2 also falls
        ' through to the fit tests below, but leaves _mouseDown as it was.
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' All nine flags are cleared on every release, so a previous drop's results cannot leak
        ' into this one. Each later block tests them for exactly 0 or 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own numbers. The code pairs chiffre1g with a neighbour on its
        ' left, chiffre1d with a neighbour on its right, and chiffre1b with a neighbour 53 pixels
        ' below, as the position tests further down show.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 4

TEST_LES_TRIANGLES:
        ' First attempt: the piece should sit 30 pixels to the right of a placed piece. Names
        ' triangle1_2 through triangle61_6 with an even second index are built, and each name
        ' costs a full scan of Panel1.Controls.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, and only those whose Top
                        ' is more than one triangle1_1 height above socle1's Top. The
                        ' exact-neighbour searches further down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight-letter "triangle" prefix, so
                            ' triangle12_4 gives couleur1 = "coul12_4d". The trailing letter
                            ' selects which side's colour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and the couleur test below
                            ' reads the shared couleur value once the call returns.
                            Call couleur_triangle()
                            ' The snap window is plus or minus 10 pixels on both axes around the
                            ' slot 30 pixels right of ctrl. Example: ctrl at Top 100, Left 200
                            ' with the piece dropped at Top 106, Left 236 gives differences of 6
                            ' and 236 - 230 = 6. Both are in range, so the piece snaps to Top 100,
                            ' Left 230.
                            If triangle25_3.Top - ctrl.Top <= 10 And triangle25_3.Top - ctrl.Top >= -10 And triangle25_3.Left - (ctrl.Left + 30) <= 10 And triangle25_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 4 is accepted together with 1 for a d side. The same
                                ' pattern recurs below, with 2 or 4 for g sides and 3 or 4 for h
                                ' sides.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre must name the side before chiffrage runs. The value
                                    ' read from chiffred afterwards is kept as chiffre2d for the
                                    ' first calculation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred


                                    ' Disabling the piece marks it as placed, which is the same
                                    ' marker this handler uses to recognise other placed pieces.
                                    ' The loops are not exited after a match, so later controls
                                    ' are still compared against the new, snapped position.
                                    triangle25_3.Top = ctrl.Top
                                    triangle25_3.Left = ctrl.Left + 30
                                    triangle25_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch inside the snap window sends the piece
                                    ' back to triangle25_2's position and ends the handler.
                                    ' Neither the left nor the upper attempt is tried after this.
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    Return

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, look for a placed piece exactly 30 pixels to its right on the
        ' same Top. Exact equality works here because both pieces sit on snapped coordinates.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This neighbour's g side touches the piece's right side, so its
                                ' value becomes chiffre3g, which is later paired with chiffre1d in
                                ' the second row.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle25_3.Left + 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        ' The snap above has already disabled the piece, so this
                                        ' rejection restores Enabled along with the position,
                                        ' undoing the placement.
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        triangle25_3.Enabled = True
                                        Return


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Look for a placed piece exactly 53 pixels below on the same Left. Its h side is read
        ' into chiffre4h, which the third row pairs with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle25_3.Top + 53 = ctrl3.Top And triangle25_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        triangle25_3.Enabled = True
                                        Return


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check runs whether or not the first attempt succeeded. Any disabled control
        ' with an odd second index (_1, _3 or _5) at exactly the same Top and Left rejects the
        ' drop. The name comparison stops the now-disabled triangle25_3 from matching itself.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then
                                ' Enabled is restored before the piece moves back, so a piece
                                ' disabled by the snap above can be placed again.
                                triangle25_3.Enabled = True
                                triangle25_3.Top = triangle25_2.Top
                                triangle25_3.Left = triangle25_2.Left
                                triangle25_3.Enabled = True

                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a successful right-side snap opens a sheet here, and a new calculseul instance is
        ' created and shown for each such drop.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation chooses the sign and the order of each row's two numbers. With 1, the
            ' neighbour's number comes first. With 2 and 4, the larger number comes first. With 3,
            ' the order is random. Example for 2: chiffre2d = 3 and chiffre1g = 9 fails the >
            ' test, so the row reads 9 - 3.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "-"


            ElseIf operation = 3 Then
                Randomize() 'pour initialisé le générateur de nombres aléatoires 
                mul = Int((2 * Rnd()) + 1) 'génère un nombre aléatoire de 1 à 2

                ' Rnd lies in [0, 1), so the value above can only be 1 or 2. A 1 puts the
                ' neighbour's number first, and a 2 puts the piece's own number first.
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = ":"



            End If


            ' The second row is filled only when a right-hand neighbour was matched. The same four
            ' operation cases are applied to chiffre3g against chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If
                    calculseul1.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If
                    calculseul1.signe2.Text = ":"


                End If


            End If

            ' The third row is filled only when a piece below was matched. It pairs chiffre4h with
            ' this piece's chiffre1b under the same operation rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If
                    calculseul1.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If
                    calculseul1.signe3.Text = ":"


                End If


            End If


            ' A row without a matched neighbour shows slashes in both number fields and in its
            ' result field, and that result field is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If
            ' The total is disabled only when neither extra row was filled, that is, when the
            ' first row stands alone.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x". For example, 3 gives "3 x". Rows left as slashes keep their m labels
            ' unchanged.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then

                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If


        ' Second attempt, reached only when no right-side snap happened: the piece should sit 30
        ' pixels to the left of a placed piece and touch that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This is the same plus-or-minus 10 window, now centred on
                                ' ctrl.Left - 30. A ctrl at Left 200 accepts a dropped Left from
                                ' 160 to 180, and the piece then snaps to 170.
                                If triangle25_3.Top - ctrl.Top <= 10 And triangle25_3.Top - ctrl.Top >= -10 And triangle25_3.Left - (ctrl.Left - 30) <= 10 And triangle25_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg


                                        triangle25_3.Top = ctrl.Top
                                        triangle25_3.Left = ctrl.Left - 30
                                        triangle25_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1


                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        Return


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The piece's left side may now face another placed piece exactly 30 pixels further
            ' left. That piece's d side supplies chiffre3d, which is paired with chiffre1g in the
            ' second row.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle25_3.Left - 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The piece was disabled by the left snap, so this
                                            ' rejection also restores Enabled.
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This repeats the downward check for the left placement, filling chiffre4h and trh2
            ' for the third row.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle25_3.Top + 53 = ctrl3.Top And triangle25_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Return


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs again after the second attempt, so a piece that snapped left
            ' onto an occupied slot is rejected before any sheet opens.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then
                                    triangle25_3.Enabled = True
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    triangle25_3.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This builds the sheet for the left placement. The first row pairs chiffre2g with
            ' chiffre1d, because the neighbour now touches the piece's right side.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = "-"


                ElseIf operation = 3 Then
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

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = ":"


                End If


                ' The second row holds the far-left neighbour's chiffre3d against chiffre1g,
                ' ordered by the same operation rules.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g

                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If
                        calculseul2.signe2.Text = "-"


                    ElseIf operation = 3 Then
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

                ' The third row is identical to the one built for the right placement: chiffre4h
                ' from the piece below against chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = ":"


                    End If


                End If
                ' Slashes and disabled result fields mark the rows that had no matching neighbour,
                ' just as for the first sheet.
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
                ' The m labels get the nombrechiffre prefix only on the rows that were actually
                ' filled.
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

        ' Third attempt, reached only when neither side snap worked: the piece should sit 53
        ' pixels above a placed piece and touch that piece's h side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The window is centred on ctrl.Top - 53. Example: ctrl at Top 300
                                ' with the piece at Top 240 gives 240 - 300 + 53 = -7, which is
                                ' inside the window, so Top becomes 247. Left must also be within
                                ' 10 pixels of ctrl.Left.
                                If triangle25_3.Top - ctrl.Top + 53 <= 10 And triangle25_3.Top - ctrl.Top + 53 >= -10 And triangle25_3.Left - ctrl.Left <= 10 And triangle25_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh


                                        ' The raised piece takes ctrl's Left exactly, so the
                                        ' side-neighbour tests below can use exact offsets of 30.
                                        triangle25_3.Top = ctrl.Top - 53
                                        triangle25_3.Left = ctrl.Left
                                        triangle25_3.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        Return


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a placed neighbour exactly 30 pixels to the left of the raised piece. Its d
            ' side is read into chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle25_3.Left - 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Return


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Look for a placed neighbour exactly 30 pixels to the right. It must pass the g-side
            ' colour test, and a match also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle25_3.Left + 30 = ctrl3.Left And triangle25_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else
                                            ' This rejection comes after the raised snap disabled
                                            ' the piece, so the piece is moved back and re-enabled
                                            ' before returning.
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Return


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs a third time, after the upper placement and its neighbour
            ' checks, and before this attempt's sheet opens.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then

                                    triangle25_3.Enabled = True
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    triangle25_3.Enabled = True
                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This builds the sheet for the upper placement. The first row pairs chiffre2h from
            ' the piece below with this piece's chiffre1b.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b

                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = ":"


                End If


                ' When a side neighbour was matched, the second row shows chiffre3d against
                ' chiffre1g, ordered by operation in the same way as the other sheets.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = "-"


                    ElseIf operation = 3 Then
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

                ' The third row is filled only when trh3 is 1. Otherwise it falls through to the
                ' slash handling below.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b

                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = ":"


                    End If


                End If
                ' Rows with no matching neighbour are blanked with slashes, and their result
                ' fields are disabled.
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
                ' The nombrechiffre prefixes follow the same per-row rule as for the first two
                ' sheets.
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
        ' A drop counts once, whichever attempt placed the piece. compteur shows the running
        ' total, and rejected drops never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt matched anywhere, so the piece returns to triangle25_2's position. Enabled is
        ' left as it is, because no snap in this call disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_3.Top = triangle25_2.Top
            triangle25_3.Left = triangle25_2.Left
        End If


    End Sub
End Class
