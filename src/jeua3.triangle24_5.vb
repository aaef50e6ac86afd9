' Handles the mouse release on the draggable triangle piece triangle24_5 in Panel1. A right click
' swaps it for triangle24_6. Any other release looks for an already placed, disabled even-numbered
' triangle next to the drop point and tries three placements in order: neighbour on the left,
' neighbour on the right, then neighbour below. A placement is accepted only if the colour code
' read through couleur_triangle() suits the touching side; the piece then snaps to the exact grid
' spot and the remaining sides are checked. The neighbours' numbers, read through chiffrage() into
' the chiffre* fields, fill a new calculseul window with up to three operations, and the drop is
' counted. A rejected or unmatched drop sends the piece back to triangle24_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    'cliquer le triangle , lacher et se mettre ou il faut
    Private Sub triangle24_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_5.MouseUpEvent
        ' The right button (2) hides this piece, shows triangle24_6 in its place and skips all
        ' snapping. BringToFront keeps the newly shown piece above the other Panel1 controls so it
        ' can be grabbed.
        If (e.button = 2) Then

            triangle24_5.Visible = False
            triangle24_6.Visible = True
            triangle24_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any other button except the right
        ' one still runs the placement logic below but leaves _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False

        ' These nine flags are fields shared with the rest of the handler, one set per placement
        ' case (1 left, 2 right, 3 below). trg marks the first contact, trd a side neighbour and
        ' trh the lower neighbour. Resetting them here keeps the result of a previous drop from
        ' steering this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own fixed numbers for its left (g), right (d) and bottom (b)
        ' sides. Each one is paired with a neighbour's number on one row of the calculseul window.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 4
        ' Case 1 search: names triangle1_2 through triangle61_6 with even suffixes only are built,
        ' for example a = 12 and b = 4 give "triangle12_4". Odd suffixes are never generated, so
        ' triangle24_5 can never be picked as its own neighbour here.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                ' Every generated name is compared against every control in Panel1, so the search
                ' makes 61 × 3 full passes over the control collection. At most one control has a
                ' given name.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. Pieces whose Top is not above
                        ' socle1.Top minus one triangle1_1 height are ignored. For example, with
                        ' socle1.Top = 400 and a height of 50, only a Top below 350 qualifies.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'pr eviter cQui toucher le triangle.enabled à true
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so
                            ' "triangle12_4" gives "coul12_4d". couleur_triangle() is called with
                            ' couleur1 set this way, and couleur is tested right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'pevvariable ne me retoun pas coul2_2
                            couleur_triangle()
                            ' The drop must lie within 10 pixels, vertically and horizontally, of
                            ' the spot 30 pixels right of the candidate, which puts the candidate
                            ' on the left. Example: candidate at Left 100, Top 200, drop at Left
                            ' 135, Top 195: 135 - 130 = 5 and 195 - 200 = -5, both in range.
                            If triangle24_5.Top - ctrl.Top <= 10 And triangle24_5.Top - ctrl.Top >= -10 And triangle24_5.Left - (ctrl.Left + 30) <= 10 And triangle24_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour 3 or 4 on the candidate's "d" side accepts the contact.
                                ' Any other colour rejects the whole drop at once, even if a later
                                ' candidate could have matched.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage() is driven by chiffre, set to the same "coul…d"
                                    ' name. Of the values it leaves, only chiffred is kept, as the
                                    ' left neighbour's number for row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage() 'chiffrage retourne chiffred,chiffreg,chiffreh
                                    chiffre2d = chiffred
                                    ' The piece moves to the exact grid spot (Left 130, Top 200 in
                                    ' the example) so the exact-equality checks for the other
                                    ' sides line up. Disabling it marks it as placed.
                                    triangle24_5.Top = ctrl.Top
                                    triangle24_5.Left = ctrl.Left + 30
                                    triangle24_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected contact returns the piece to triangle24_2's
                                    ' position. It was never disabled on this path, so Enabled is
                                    ' left alone. Exit Sub skips the window and the counter.
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left
                                    Exit Sub
                                    'nne pas bloquer
                                End If
                            End If
                        End If


                    End If
                Next

            Next
        Next


        ' Case 1, second side: with the piece snapped, a placed even piece exactly 30 pixels to
        ' its right, with the same Top, must show colour 1 or 4 on its "g" side. No tolerance is
        ' used, since both positions come from snapping.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' The search loops keep running after a match, so each qualifying name
                            ' is checked. A wrong colour on any exactly aligned piece undoes the
                            ' whole drop.
                            If ctrl2.Enabled = False Then 'pour eviter que triangle24_5 soit aussi aller sur triangle24_4
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'pevvariable ne me retoun pas coul2_2
                                couleur_triangle()
                                If triangle24_5.Left + 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's number is kept in chiffre3g and
                                        ' paired with chiffre1d on row two.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece had already been snapped and disabled on this
                                        ' path, so a rejection must also re-enable it, or it could
                                        ' no longer be dragged. The window is not opened.
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        triangle24_5.Enabled = True
                                        Exit Sub
                                        'nne pas bloquer
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If


        ' Case 1, lower side: a placed even piece whose Top is exactly 53 pixels below, with the
        ' same Left, must show colour 2 or 4 on its "h" side. Its number goes to chiffre4h for row
        ' three.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'pevvariable ne me retoun pas coul2_2
                                couleur_triangle()
                                ' Example: the piece snapped at Top 200, Left 130 only matches a
                                ' piece at Top 253, Left 130.
                                If triangle24_5.Top + 53 = ctrl3.Top And triangle24_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        triangle24_5.Enabled = True
                                        Exit Sub
                                        'nne pas bloquer
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If


        ' Overlap check on the odd-suffixed pieces (triangle1_1 through triangle61_5). If another
        ' disabled one already sits at exactly this Top and Left, the drop is undone. It runs
        ' whether or not case 1 matched and before the window is built, so a blocked drop opens
        ' nothing and is not counted.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle24_5, which is itself odd-suffixed
                            ' and, once snapped, disabled, so it would otherwise always match its
                            ' own position.
                            If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then

                                triangle24_5.Enabled = True
                                triangle24_5.Top = triangle24_2.Top
                                triangle24_5.Left = triangle24_2.Left

                                triangle24_5.Enabled = True



                                Exit Sub


                            End If


                        End If
                    End If
                Next

            Next
        Next


        ' Case 1 window: a new calculseul form is shown and then filled. operation picks the sign
        ' for every row: 1 "+", 2 "-", 3 "x", 4 ":".
        If trg1 = 1 Then
            Dim calcul2 = New calculseul()
            calcul2.Show()
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d = 3 and
                ' chiffre1g = 9 give "9 - 3". Equal values fall to the Else branch with chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g

                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. It decides at
                ' random which factor is written first.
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
                ' Division also puts the larger value first, so 9 and 3 give "9 : 3".
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g

                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = ":"
            End If


            ' Row two, filled only when a right neighbour matched: chiffre3g against chiffre1d
            ' (6), with the same operator rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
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
            ' Row three, filled only when a lower neighbour matched: chiffre4h against chiffre1b
            ' (4).
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre5.Text = chiffre4h
                    calcul2.chiffre6.Text = chiffre1b
                    calcul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = ":"
                End If

            End If


            ' A row with no matching neighbour shows "/" in both operands and the result. Its
            ' result box is disabled so only real rows can be answered.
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

            ' When only row one exists, the total box is also set to "/" and disabled, since there
            ' is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each row in use gets the prefix nombrechiffre & " x" on
            ' both operand labels. Rows set to "/" keep their labels as they were.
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

        ''''''''''''''''''''''''triangle g et d

        If trg1 = 0 Then

            ' Case 2, tried only when case 1 found no contact: the same search, but the drop must
            ' be near the spot 30 pixels left of a placed even piece (the neighbour is on the
            ' right), and that piece's "g" side must be colour 1 or 4.
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'pr eviter cQui toucher le triangle.enabled à true
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'pevvariable ne me retoun pas coul2_2
                                couleur_triangle()
                                ' Example: candidate at Left 200, Top 200, drop at Left 165, Top
                                ' 208: 165 - 170 = -5 and 8, both within 10, so the piece snaps to
                                ' Left 170, Top 200.
                                If triangle24_5.Top - ctrl.Top <= 10 And triangle24_5.Top - ctrl.Top >= -10 And triangle24_5.Left - (ctrl.Left - 30) <= 10 And triangle24_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage() 'chiffrage retourne chiffred,chiffreg,chiffreh
                                        ' chiffre2g is paired with chiffre1d on row one. gauche is
                                        ' set to 1 only on this path in this handler.
                                        chiffre2g = chiffreg
                                        triangle24_5.Top = ctrl.Top
                                        triangle24_5.Left = ctrl.Left - 30
                                        triangle24_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A rejection here needs no re-enable, because the piece
                                        ' was not yet disabled.
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        Exit Sub
                                        'nne pas bloquer
                                    End If
                                End If
                            End If


                        End If
                    Next

                Next
            Next

            ' Case 2, opposite side: a placed even piece exactly 30 pixels to the left, same Top,
            ' must show colour 3 or 4 on its "d" side. Its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'pour eviter que triangle24_5 soit aussi aller sur triangle24_4
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'pevvariable ne me retoun pas coul2_2
                                    couleur_triangle()
                                    If triangle24_5.Left - 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            ' Re-enabling is needed because the snap above already
                                            ' disabled the piece.
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                            'nne pas bloquer
                                        End If
                                    End If
                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' Same lower-side check as case 1, 53 pixels below with the same Left. It reuses
            ' chiffre4h and sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'pevvariable ne me retoun pas coul2_2
                                    couleur_triangle()
                                    If triangle24_5.Top + 53 = ctrl3.Top And triangle24_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                            'nne pas bloquer
                                        End If
                                    End If
                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' The same overlap check as case 1. It runs only inside case 2's block, before case
            ' 2's window is built.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then

                                    triangle24_5.Enabled = True
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left


                                    triangle24_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Case 2 window, with the sides mirrored from case 1: row one chiffre2g against
            ' chiffre1d (6), row two chiffre3d against chiffre1g (9), row three chiffre4h against
            ' chiffre1b (4).
            If trg2 = 1 Then
                Dim calcul2 = New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 8 and chiffre1d = 6 give "8 - 6". With
                    ' chiffre2g = 2 the row reads "6 - 2".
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
                        ' Row two follows the same larger-first rule for "-" and ":", and the
                        ' random order for "x".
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
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If


                ' Unmatched rows two and three are blanked with "/" and their result boxes
                ' disabled, exactly as in case 1.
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


                ' The multiplier prefix is applied only to rows that were actually filled.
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


        ' Case 3, tried only when neither side placement matched: the drop must be within 10
        ' pixels of the spot 53 pixels above a placed even piece (the neighbour is below), with
        ' the same Left within 10. That piece's "h" side must be colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'pr eviter cQui toucher le triangle.enabled à true
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'pevvariable ne me retoun pas coul2_2
                                couleur_triangle()
                                ' Example: candidate at Top 300, Left 100, drop at Top 250, Left
                                ' 104: 250 - 300 + 53 = 3 and 4, both in range, so the piece snaps
                                ' to Top 247, Left 100.
                                If triangle24_5.Top - ctrl.Top + 53 <= 10 And triangle24_5.Top - ctrl.Top + 53 >= -10 And triangle24_5.Left - ctrl.Left <= 10 And triangle24_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage() 'chiffrage retourne chiffred,chiffreg,chiffreh
                                        ' The lower neighbour's number goes to chiffre2h for row
                                        ' one, paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle24_5.Top = ctrl.Top - 53
                                        triangle24_5.Left = ctrl.Left
                                        triangle24_5.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle24_5.Top = triangle24_2.Top
                                        triangle24_5.Left = triangle24_2.Left
                                        Exit Sub
                                        'nne pas bloquer
                                    End If
                                End If
                            End If


                        End If
                    Next

                Next
            Next

            ' Case 3, side checks: a placed even piece exactly 30 pixels to the left must show
            ' colour 3 or 4 on its "d" side. Its number goes to chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'pour eviter que triangle24_5 soit aussi aller sur triangle24_4
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'pevvariable ne me retoun pas coul2_2
                                    couleur_triangle()
                                    If triangle24_5.Left - 30 = ctrl2.Left And triangle24_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                            'nne pas bloquer
                                        End If
                                    End If
                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' A placed even piece exactly 30 pixels to the right must show colour 1 or 4 on its
            ' "g" side. This also sets trd3, with its number in chiffre3g.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'pevvariable ne me retoun pas coul2_2
                                    couleur_triangle()
                                    If triangle24_5.Left + 30 = ctrl3.Left And triangle24_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle24_5.Top = triangle24_2.Top
                                            triangle24_5.Left = triangle24_2.Left
                                            triangle24_5.Enabled = True
                                            Exit Sub
                                            'nne pas bloquer
                                        End If
                                    End If
                                End If


                            End If
                        Next

                    Next
                Next
            End If

            ' The same overlap check as the other cases, guarded by the surrounding trg1 = 0 and
            ' trg2 = 0 test.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_5.Top = ctrl4.Top And triangle24_5.Left = ctrl4.Left And ctrl4.Name <> "triangle24_5" Then

                                    triangle24_5.Enabled = True
                                    triangle24_5.Top = triangle24_2.Top
                                    triangle24_5.Left = triangle24_2.Left


                                    triangle24_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' Case 3 window: row one chiffre2h against chiffre1b (4), row two chiffre3d against
        ' chiffre1g (9) when trd3 is set.
        If trg3 = 1 Then
            Dim calcul2 = New calculseul()
            calcul2.Show()
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2h
                calcul2.chiffre2.Text = chiffre1b
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2h > chiffre1b Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                Else
                    calcul2.chiffre1.Text = chiffre1b
                    calcul2.chiffre2.Text = chiffre2h
                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                Else
                    calcul2.chiffre1.Text = chiffre1b
                    calcul2.chiffre2.Text = chiffre2h
                End If
                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2h > chiffre1b Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                Else
                    calcul2.chiffre1.Text = chiffre1b
                    calcul2.chiffre2.Text = chiffre2h
                End If
                calcul2.signe1.Text = ":"
            End If

            ' Row two uses the same sign rules: larger first for "-" and ":", random order for
            ' "x".
            If trd3 = 1 Then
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
            ' The neighbour below is already used on row one, and trh3 is never set to 1 in this
            ' case, so this block is not reached here. Row three ends as "/".
            If trh3 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre5.Text = chiffre4h
                    calcul2.chiffre6.Text = chiffre1b
                    calcul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If
                    calcul2.signe3.Text = ":"
                End If

            End If


            If trd3 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If


            If trh3 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If

            ' With no side neighbour (trd3 = 0) and row three always blank in this case, only row
            ' one remains, so the total is disabled.
            If trd3 = 0 And trh3 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If


            ' Only rows one and, when trd3 is set, two get the multiplier prefix in this case.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"
                If trd3 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh3 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If



        ' Every accepted placement increments compteurtriangle and shows it in compteur. Rejected
        ' or overlapping drops left earlier through Exit Sub and never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If



        ' A drop with no neighbour in range in any case returns the piece to triangle24_2's
        ' position. It stays enabled, since it was never snapped.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_5.Top = triangle24_2.Top
            triangle24_5.Left = triangle24_2.Left

        End If


    End Sub


End Class
