' Handles the release of one triangle piece dropped on a panel of triangle controls, and when it
' lands beside a matching piece it opens a calculation exercise. On release the handler tries
' three layouts in turn. Each layout builds control names from loop counters, scans Panel1 for
' disabled pieces, snaps this piece to one of them within a ten-unit tolerance, then looks for
' exact neighbours on two more sides. Colour codes come from couleur_triangle and numbers from
' chiffrage, both fed through shared form fields, so each call must follow the field it reads. A
' wrong colour, or a piece already on the snapped spot, sends the piece back to triangle10_2's
' position and ends the handler. A successful layout fills a new calculseul form and raises the
' placed-piece counter.
Imports AxTransPicture
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle10_5, whichever button was used. The trg/trd/trh
    ''' flags set here select which layout matched and which rows of the exercise form are filled,
    ''' so the order of the blocks below matters: each later layout is only tried while the earlier
    ''' ones set no flag.
    ''' </summary>
    Private Sub triangle10_5_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle10_5.MouseUpEvent
        ' Right button hides this piece and shows triangle10_6 in its place. The placement checks
        ' below do not run.
        If e.button = 2 Then
            triangle10_5.Visible = False
            triangle10_6.Visible = True
            triangle10_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any button other than 2 still goes through all
        ' the placement checks below.
        If e.button = 1 Then
            'Verif de la posé du triangle

            _mouseDown = False
        End If

        ' All nine flags start at 0 on every release, so nothing from an earlier drop can leak
        ' into this one. trg1, trg2 and trg3 mark which layout snapped the piece; trd and trh mark
        ' the extra neighbours found for that layout.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are this piece's own numbers. Each layout pairs one of them with the neighbour's
        ' number: 7 with chiffre2d in the first layout, 2 with chiffre2g in the second, and 3 with
        ' chiffre2h in the third. The bottom neighbour in every layout is paired with 3 as well.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1b = 3

        'Pour savoir sur quoi on a posé le triangle

        Dim calcseul As calculseul
        ' Builds every name from triangle1_2 to triangle61_6 with even suffixes 2, 4 and 6, and
        ' compares each name against all controls in Panel1. The scan therefore costs 183 passes
        ' over the control list, and only controls that exist under those names are tested.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A target must already be placed, which the code marks with Enabled =
                        ' False. Its Top must also lie above socle1 by more than one piece height,
                        ' so pieces still resting on the base line are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            'Détermine la couleur du deuxième triangle 
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' Mid$ from position 9 drops the 8 letters of "triangle". For
                            ' triangle3_4 this yields couleur1 = "coul3_4d". couleur1 has to be
                            ' set before the call, because couleur is tested right after it.
                            couleur_triangle()

                            'remet le triangle seulement si c'est le premier à être posé
                            If triangle10_5.Top - ctrl.Top <= 10 And triangle10_5.Top - ctrl.Top >= -10 And triangle10_5.Left - (ctrl.Left + 30) <= 10 And triangle10_5.Left - (ctrl.Left + 30) >= -10 Then


                                'on détermine si il à posé sur le bon triangle
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"

                                    ' chiffre has to be set just before this call, because
                                    ' chiffred is read right after it. chiffred is copied into
                                    ' chiffre2d, the left operand of the first exercise row for
                                    ' this layout.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot matters: the neighbour and
                                    ' overlap scans below compare positions with strict equality,
                                    ' so they only match once Top and Left have been set here.
                                    triangle10_5.Top = ctrl.Top
                                    triangle10_5.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed, the same way the
                                    ' scans recognise other placed pieces. The overlap scan below
                                    ' has to skip its own name for this reason.
                                    triangle10_5.Enabled = False
                                    trg1 = 1


                                Else

                                    ' Wrong colour: the piece returns to triangle10_2's position
                                    ' and stays enabled, because Enabled has not been changed yet
                                    ' on this path.
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left


                                    Exit Sub

                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Second side, searched only after a snap. It looks for a placed piece exactly 30 units to
        ' the right at the same Top, with no tolerance and no check against socle1. Its colour
        ' code uses the "g" suffix.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                'Détermine la couleur du deuxième triangle 
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                'remet le triangle seulement si c'est le premier à être posé
                                If triangle10_5.Left + 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then


                                    'on détermine si il à posé sur le bon triangle
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else

                                        ' A neighbour of the wrong colour undoes the snap: the
                                        ' piece returns to triangle10_2's spot and is re-enabled,
                                        ' since the first scan had disabled it. trg1 is still 1,
                                        ' but Exit Sub prevents the exercise form from opening.
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left

                                        triangle10_5.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Third side: a placed piece whose Top is exactly 53 greater at the same Left. Codes 2 or
        ' 4 on its "h" entry are accepted, and chiffre4h then feeds the third exercise row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                'Détermine la couleur du deuxième triangle 
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                'remet le triangle seulement si c'est le premier à être posé
                                If triangle10_5.Top + 53 = ctrl3.Top And triangle10_5.Left = ctrl3.Left Then


                                    'on détermine si il à posé sur le bon triangle
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1


                                    Else

                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left

                                        ' Same rollback as for the right-hand neighbour: the snap
                                        ' is undone and the piece becomes movable again before
                                        ' leaving.
                                        triangle10_5.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Collision check over the odd-suffixed names 1, 3 and 5. It runs even when no snap
        ' happened. If any placed piece sits at exactly this piece's current Top and Left, the
        ' drop is refused.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is required because this piece is itself an
                            ' odd-suffixed name that is disabled after a snap. Without it, the
                            ' piece would always collide with itself.
                            If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And
                                ctrl4.Name <> "triangle10_5" Then

                                ' Enabled is reset to True so the refused piece can be dragged
                                ' again, and the piece goes back to triangle10_2's position.
                                triangle10_5.Enabled = True
                                triangle10_5.Top = triangle10_2.Top
                                triangle10_5.Left = triangle10_2.Left

                                triangle10_5.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created on every successful placement of the first layout. Its
        ' first row always pairs chiffre2d with this piece's 7, and operation picks the sign.
        If trg1 = 1 Then
            calcseul = New calculseul
            calcseul.Show()

            If operation = 1 Then

                ' Numbers are assigned to Text fields, so they show as text through Visual Basic's
                ' implicit conversion.
                calcseul.chiffre1.Text = chiffre2d
                calcseul.chiffre2.Text = chiffre1g
                calcseul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first, so the displayed result cannot be
                ' negative. Example: chiffre2d 4 and chiffre1g 7 give 7 − 4. On a tie the Else
                ' branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If
                calcseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize seeds Rnd from the system timer. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is always 1 or 2, and the two factors are shown in a random
                ' order.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If
                calcseul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division keeps the same order rule as subtraction, larger first. Nothing here
                ' checks that the division comes out even.
                If chiffre2d > chiffre1g Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If
                calcseul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with this piece's 2, using the same operator rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcseul.chiffre3.Text = chiffre3g
                    calcseul.chiffre4.Text = chiffre1d
                    calcseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If
                    calcseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If
                    calcseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If
                    calcseul.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the bottom neighbour matched. It pairs chiffre4h
            ' with this piece's 3.
            If trh1 = 1 Then
                If operation = 1 Then

                    calcseul.chiffre5.Text = chiffre4h
                    calcseul.chiffre6.Text = chiffre1b
                    calcseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h
                    End If
                    calcseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h
                    End If
                    calcseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                    Else
                        calcseul.chiffre5.Text = chiffre1b
                        calcseul.chiffre6.Text = chiffre4h
                    End If
                    calcseul.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are filled with "/" and their result boxes are disabled, so
            ' the student is only asked for the rows that exist.
            If trd1 = 0 Then
                calcseul.chiffre3.Text = "/"
                calcseul.chiffre4.Text = "/"
                calcseul.resultat2.Text = "/"
                calcseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcseul.chiffre5.Text = "/"
                calcseul.chiffre6.Text = "/"
                calcseul.resultat3.Text = "/"
                calcseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, because a single
            ' row needs no sum.
            If trd1 = 0 And trh1 = 0 Then
                calcseul.total.Text = "/"
                calcseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand shown gets a prefix of nombrechiffre
            ' followed by " x". The labels for rows two and three are set only when those rows are
            ' in use.
            If chiffremultiple = 1 Then
                calcseul.m1.Text = nombrechiffre & " x"
                calcseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    calcseul.m3.Text = nombrechiffre & " x"
                    calcseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    calcseul.m5.Text = nombrechiffre & " x"
                    calcseul.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If

        ' Second layout, tried only when the first did not snap. The target spot is 30 units to
        ' the left of a placed even-suffixed piece, and that piece's "g" colour entry is tested.
        If trg1 = 0 Then

            'POUR LES TRIANGLES VERS LA GAUCHE


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                'Détermine la couleur du deuxième triangle 
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()

                                'remet le triangle seulement si c'est le premier à être posé
                                If triangle10_5.Top - ctrl.Top <= 10 And triangle10_5.Top - ctrl.Top >= -10 And triangle10_5.Left - (ctrl.Left - 30) <= 10 And triangle10_5.Left - (ctrl.Left - 30) >= -10 Then


                                    'on détermine si il à posé sur le bon triangle
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_5.Top = ctrl.Top
                                        triangle10_5.Left = ctrl.Left - 30

                                        triangle10_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1


                                    Else

                                        ' Wrong colour: the piece returns without any change to
                                        ' Enabled, since it has not been disabled yet.
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left


                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 units to the left of the snapped piece. Its "d"
            ' entry must hold code 3 or 4, and it supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    'Détermine la couleur du deuxième triangle 
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'remet le triangle seulement si c'est le premier à être posé
                                    If triangle10_5.Left - 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then


                                        'on détermine si il à posé sur le bon triangle
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else

                                            ' The snap is undone and the piece re-enabled before
                                            ' leaving, as in the first layout.
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left

                                            triangle10_5.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The bottom neighbour is checked the same way as in the first layout: Top 53 greater,
            ' same Left, code 2 or 4, and the result goes into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    'Détermine la couleur du deuxième triangle 
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    'remet le triangle seulement si c'est le premier à être posé
                                    If triangle10_5.Top + 53 = ctrl3.Top And triangle10_5.Left = ctrl3.Left Then


                                        'on détermine si il à posé sur le bon triangle
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1


                                        Else

                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left

                                            triangle10_5.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Collision check repeated for this layout, against the snapped position if a snap
            ' happened, otherwise against the release position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And
                                    ctrl4.Name <> "triangle10_5" Then

                                    triangle10_5.Enabled = True
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left

                                    triangle10_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The exercise form for the second layout pairs chiffre2g with this piece's 2 in the
            ' first row. When the left-hand neighbour matched, the second row pairs chiffre3d with
            ' 7.
            If trg2 = 1 Then


                calcseul = New calculseul
                calcseul.Show()


                If operation = 1 Then

                    calcseul.chiffre1.Text = chiffre2g
                    calcseul.chiffre2.Text = chiffre1d
                    calcseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2g 5 and chiffre1d 2 give "5 - 2". If chiffre2g were 1, the
                    ' order would flip to "2 - 1".
                    If chiffre2g > chiffre1d Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If
                    calcseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If
                    calcseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If
                    calcseul.signe1.Text = ":"

                End If

                ' The second row uses chiffre3d and chiffre1g here, the reverse of the first
                ' layout, because this neighbour lies on the other side.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre3.Text = chiffre3d
                        calcseul.chiffre4.Text = chiffre1g
                        calcseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = ":"
                    End If
                End If
                ' The third row again pairs chiffre4h with 3, filled only when trh2 is set.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                        calcseul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked with "/" and their result boxes disabled, exactly as in
                ' the first layout.
                If trd2 = 0 Then
                    calcseul.chiffre3.Text = "/"
                    calcseul.chiffre4.Text = "/"
                    calcseul.resultat2.Text = "/"
                    calcseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcseul.chiffre5.Text = "/"
                    calcseul.chiffre6.Text = "/"
                    calcseul.resultat3.Text = "/"
                    calcseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcseul.total.Text = "/"
                    calcseul.total.Enabled = False
                End If


                ' The optional prefix labels follow the same rule as the first layout, keyed on
                ' trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcseul.m1.Text = nombrechiffre & " x"
                    calcseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcseul.m3.Text = nombrechiffre & " x"
                        calcseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calcseul.m5.Text = nombrechiffre & " x"
                        calcseul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If
        ' Third layout, tried only when neither side snap worked. The piece snaps 53 units above a
        ' placed even-suffixed piece, which must show code 2 or 4 on its "h" entry.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                'Détermine la couleur du deuxième triangle 
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "h"
                                couleur_triangle()

                                'remet le triangle seulement si c'est le premier à être posé
                                If triangle10_5.Top - ctrl.Top + 53 <= 10 And triangle10_5.Top - ctrl.Top + 53 >= -10 And triangle10_5.Left - ctrl.Left <= 10 And triangle10_5.Left - ctrl.Left >= -10 Then


                                    'on détermine si il à posé sur le bon triangle
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "h"

                                        chiffrage()
                                        ' chiffre2h becomes the first operand of this layout's
                                        ' first row, paired with this piece's 3.
                                        chiffre2h = chiffreh
                                        triangle10_5.Top = ctrl.Top - 53
                                        triangle10_5.Left = ctrl.Left

                                        triangle10_5.Enabled = False
                                        trg3 = 1


                                    Else

                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left


                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed piece exactly 30 units to the left. Its "d" entry must hold code
            ' 3 or 4, and it supplies chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    'Détermine la couleur du deuxième triangle 
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    'remet le triangle seulement si c'est le premier à être posé
                                    If triangle10_5.Left - 30 = ctrl2.Left And triangle10_5.Top = ctrl2.Top Then


                                        'on détermine si il à posé sur le bon triangle
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else

                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left

                                            triangle10_5.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Looks for a placed piece exactly 30 units to the right. Its "g" entry must hold code
            ' 1 or 4, and it supplies chiffre3g. This scan also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    'Détermine la couleur du deuxième triangle 
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    'remet le triangle seulement si c'est le premier à être posé
                                    If triangle10_5.Left + 30 = ctrl3.Left And triangle10_5.Top = ctrl3.Top Then


                                        'on détermine si il à posé sur le bon triangle
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else

                                            ' A mismatch on either side undoes the snap and
                                            ' re-enables the piece before leaving.
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left

                                            triangle10_5.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Collision check for the third layout, with the same self-exclusion by name as the
            ' earlier checks.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And
                                    ctrl4.Name <> "triangle10_5" Then

                                    triangle10_5.Enabled = True
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left

                                    triangle10_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The exercise form for the third layout pairs chiffre2h with 3 in the first row.
            If trg3 = 1 Then
                calcseul = New calculseul
                calcseul.Show()

                If operation = 1 Then

                    calcseul.chiffre1.Text = chiffre2h
                    calcseul.chiffre2.Text = chiffre1b
                    calcseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcseul.chiffre1.Text = chiffre2h
                        calcseul.chiffre2.Text = chiffre1b
                    Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h
                    End If
                    calcseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcseul.chiffre1.Text = chiffre2h
                        calcseul.chiffre2.Text = chiffre1b
                    Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h
                    End If
                    calcseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcseul.chiffre1.Text = chiffre2h
                        calcseul.chiffre2.Text = chiffre1b
                    Else
                        calcseul.chiffre1.Text = chiffre1b
                        calcseul.chiffre2.Text = chiffre2h
                    End If
                    calcseul.signe1.Text = ":"

                End If

                ' When trd3 is set, the second row is built from chiffre3d and chiffre1g,
                ' whichever of the two side scans set the flag.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre3.Text = chiffre3d
                        calcseul.chiffre4.Text = chiffre1g
                        calcseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = ":"
                    End If
                End If

                ' The third row is shown only when trh3 is 1. trh3 starts at 0 on every release,
                ' and the scans of this layout shown above do not change it.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calcseul.chiffre5.Text = chiffre4h
                        calcseul.chiffre6.Text = chiffre1b
                        calcseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcseul.chiffre5.Text = chiffre4h
                            calcseul.chiffre6.Text = chiffre1b
                        Else
                            calcseul.chiffre5.Text = chiffre1b
                            calcseul.chiffre6.Text = chiffre4h
                        End If
                        calcseul.signe3.Text = ":"
                    End If
                End If
                ' The same blanking of unused rows and disabling of the total applies here.
                If trd3 = 0 Then
                    calcseul.chiffre3.Text = "/"
                    calcseul.chiffre4.Text = "/"
                    calcseul.resultat2.Text = "/"
                    calcseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcseul.chiffre5.Text = "/"
                    calcseul.chiffre6.Text = "/"
                    calcseul.resultat3.Text = "/"
                    calcseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcseul.total.Text = "/"
                    calcseul.total.Enabled = False
                End If

                ' The prefix labels for this layout follow trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcseul.m1.Text = nombrechiffre & " x"
                    calcseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcseul.m3.Text = nombrechiffre & " x"
                        calcseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcseul.m5.Text = nombrechiffre & " x"
                        calcseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' The counter rises once per release that snapped in any layout. The early-exit paths skip
        ' this line, so refused drops are never counted. compteur shows the running value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No layout snapped: the piece returns to triangle10_2's position and stays movable, since
        ' nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle10_5.Top = triangle10_2.Top
            triangle10_5.Left = triangle10_2.Left
        End If
    End Sub

End Class
