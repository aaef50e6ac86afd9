Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle57_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_6.MouseUpEvent

        ' Only one of these forms is ever created per release, because the three modes exclude
        ' each other: calcul2 needs trg1 to be 0 and calcul3 needs both trg1 and trg2 to be 0.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' The right button swaps this piece for triangle57_1. The placement checks below do not run
        ' after a right release.
        If e.button = 2 Then
            triangle57_6.Visible = False
            triangle57_1.Visible = True
            ' BringToFront raises triangle57_1 above the other controls of its container, so the
            ' swapped-in piece is drawn on top where the pieces overlap.
            triangle57_1.BringToFront()
            ' Leaving here also leaves _mouseDown as it was, because that flag is cleared only on
            ' a left release.
            Return
        End If
        If e.button = 1 Then
            ' Only a left release clears the drag flag; any other button that is not the right one
            ' still runs every placement check below.
            _mouseDown = False
        End If
        ' These flags are form-level state, so they are zeroed on every release; otherwise a
        ' successful placement from an earlier release would reopen forms and bump the counter
        ' again.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own side numbers: 1 on its g side, 3 on its d side and 6 on its h
        ' side. Each exercise line pairs one of them with the facing side of a neighbour.
        chiffre1g = 1
        chiffre1d = 3
        chiffre1h = 6

        ''''''triangle principal'''''''

        For a = 1 To 61
            ' Only the odd suffixes 1, 3 and 5 are scanned as snap partners, for names triangle1_1
            ' to triangle61_5. The For Each looks the control up by name, so a name with no
            ' matching control is simply passed over.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A partner must be disabled, the same state this handler gives
                        ' triangle57_6 once it snaps. The piece must also be dropped higher than
                        ' socle1's top by at least the height of triangle1_1.
                        If ctrl.Enabled = False And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_3 yields coul12_3d. The code reads couleur straight after
                            ' couleur_triangle returns.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Worked example: the partner is at Left 100, Top 200 and the piece is
                            ' dropped at Left 135, Top 195. Then 135 - 130 = 5 and 195 - 200 = -5,
                            ' both within 10, so the piece snaps to Left 130, Top 200.
                            If triangle57_6.Top - ctrl.Top <= 10 And triangle57_6.Top - ctrl.Top >= -10 And triangle57_6.Left - (ctrl.Left + 30) <= 10 And triangle57_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Any colour value from 1 to 4 accepts the partner's d side; every
                                ' other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre names the same d side, and chiffred is read right
                                    ' after chiffrage returns; chiffre2d keeps the number for the
                                    ' first exercise line.
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is required, because the
                                    ' neighbour and overlap searches below compare positions with
                                    ' = and no tolerance.
                                    triangle57_6.Top = ctrl.Top
                                    triangle57_6.Left = ctrl.Left + 30
                                    ' Disabling marks triangle57_6 as placed, which is the state
                                    ' the searches look for on other pieces; trg1 then opens the
                                    ' neighbour searches and the first form.
                                    triangle57_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle57_1's spot
                                    ' and ends the handler before any form is opened or the
                                    ' counter changes.
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ''''''triangle à gauche'''''''
        If trg1 = 1 Then
            ' The right-hand neighbour search runs only after a snap in this mode. It needs a
            ' disabled odd piece exactly 30 pixels to the right at the same Top.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle57_6.Left + 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then

                                    ' Only colours 2 or 4 accept the neighbour's g side, a
                                    ' narrower set than the 1 to 4 allowed for the snap partner's
                                    ' d side.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g holds the right-hand neighbour's number for
                                        ' the second exercise line, where it is paired with the
                                        ' piece's own d number 3.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This refusal also re-enables the piece, undoing the
                                        ' disable set during the snap so the piece can be dragged
                                        ' again.
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        triangle57_6.Enabled = True
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ''''''triangle 1_1'''''''
        If trg1 = 1 Then
            ' The upper neighbour must sit exactly 53 pixels above at the same Left. It is matched
            ' on its b side, and colours 3 or 4 accept it.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle57_6.Top - 53 = ctrl3.Top And triangle57_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre4b is paired later with the piece's own h number
                                        ' 6 on the third exercise line.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        triangle57_6.Enabled = True
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ''''''triangle 3_1et1'''''''
        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 are scanned for a disabled piece already at exactly this
            ' position. This check runs even when nothing snapped, and then it compares the drop
            ' position as it stands.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle57_6 is excluded by name, since after a snap it is itself
                            ' disabled at this very position and would otherwise always count as
                            ' an overlap.
                            If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                ' On an occupied spot the piece is sent back and re-enabled. Flags
                                ' set by the neighbour searches no longer matter, because the
                                ' handler returns before any form or counter update.
                                triangle57_6.Enabled = True
                                triangle57_6.Top = triangle57_1.Top
                                triangle57_6.Left = triangle57_1.Left
                                triangle57_6.Enabled = True
                                Return

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ''''traitement du triangle de gauche dans la troisième fonction '''

        If trg1 = 1 Then
            ' A new calculseul form is created for each successful snap; nothing in this handler
            ' closes one opened by an earlier release.
            calcul1 = New calculseul
            calcul1.Show()

            '''''traitement grand triangle'''''

            If operation = 1 Then
                ' operation picks the operator: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
                ' ":". For "+" the partner's number always comes first; for example, partner 5
                ' against own g number 1 shows 5 + 1.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first so the difference is never negative.
                ' Partner 2 against own 1 shows 2 - 1; with equal numbers the Else branch runs and
                ' shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so this always gives 1 or
                ' 2. For example, Rnd 0.73 gives Int(2.46) = 2, which puts the piece's own number
                ' first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            '''''traitement petit triangle à droite'''''

            If trd1 = 1 Then
                If operation = 1 Then
                    ' The second line pairs the right-hand neighbour's g number with the piece's
                    ' own d number 3, using the same ordering rule for each operator as the first
                    ' line.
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
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ''''traitement du petit triangle 1_1'''

            If trh1 = 1 Then
                If operation = 1 Then
                    ' The third line pairs the upper neighbour's b number with the piece's own h
                    ' number 6.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ''''le petit triangle de droite est foncé'''''

            If trd1 = 0 Then
                ' Without a right-hand neighbour, the second line shows "/" and its answer box is
                ' disabled so it cannot be filled in.
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            ''''le petit triangle 1_1 est foncé'''''

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ''''les deux petits triangles sont foncés''''

            If trd1 = 0 And trh1 = 0 Then
                ' With neither small neighbour, total is also blanked and disabled, which leaves
                ' only the first line to answer.
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ''''traitement des chiffres multiples '''

            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each shown number gets a label made of nombrechiffre
                ' followed by " x". The labels m3 to m6 are filled only for lines that actually
                ' have a neighbour.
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


        ''''traitement triangle de droite dans la même fonction '''

        ''''''les 3 autres triangles sont éclairés'''''

        If trg1 = 0 Then
            '''''triangle a gauche'''''

            For a = 1 To 61
                ' The second mode is tried only when the first did not snap. The piece must be
                ' dropped about 30 pixels to the left of a placed odd piece, and it is matched on
                ' that piece's g side.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Worked example: the partner is at Left 100, Top 200 and the
                                ' piece is dropped at Left 64, Top 204. Then 64 - 70 = -6 and 204
                                ' - 200 = 4, so the piece snaps to Left 70, Top 200.
                                If triangle57_6.Top - ctrl.Top <= 10 And triangle57_6.Top - ctrl.Top >= -10 And triangle57_6.Left - (ctrl.Left - 30) <= 10 And triangle57_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colours 2 or 4 accept the partner's g side, which is paired
                                    ' later with the piece's own d number 3.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_6.Top = ctrl.Top
                                        triangle57_6.Left = ctrl.Left - 30
                                        triangle57_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is never reset in
                                        ' this handler, so it stays at 1 after later releases that
                                        ' use other modes.
                                        gauche = 1
                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '''''triangle a droite'''''
            If trg2 = 1 Then
                ' Here the snap partner is on the right, so the extra side neighbour is looked for
                ' exactly 30 pixels to the left, on its d side. Colours 1 to 4 accept it.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle57_6.Left - 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d is paired with the piece's own g number 1
                                            ' on the second line of this mode's form.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ''''traitement du petit triangle 1_1 avec le triangle foncé'''

            If trg2 = 1 Then
                ' The upper neighbour check is the same as in the first mode: exactly 53 pixels
                ' above, b side, colours 3 or 4, with the number stored in chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle57_6.Top - 53 = ctrl3.Top And triangle57_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ''''traitement du 3 et du 1 avec le triangle foncé'''

            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            ' The same overlap rule as in the first mode, with the disabled test
                            ' and the position test folded into one condition.
                            If ctrl4.Enabled = False And triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then
                                triangle57_6.Enabled = True
                                triangle57_6.Top = triangle57_1.Top
                                triangle57_6.Left = triangle57_1.Left
                                triangle57_6.Enabled = True
                                Return

                            End If
                        End If
                    Next
                Next
            Next
            '''traitement du triangle de droite dans la troisième fonction '''
            If trg2 = 1 Then
                ' This mode's form pairs the partner's g number with own d number 3, the left
                ' neighbour's d number with own g number 1, and the upper neighbour's b number
                ' with own h number 6.
                calcul2 = New calculseul
                calcul2.Show()
                '''''traitement grand triangle'''''
                If operation = 1 Then
                    ' The operator ordering matches the first form: the partner comes first for
                    ' "+", the larger number first for "-" and ":", and a random order for "x".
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
                    mul = Int((2 * Rnd()) + 1)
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
                '''''traitement petit triangle à droite'''''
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
                        mul = Int((2 * Rnd()) + 1)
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
                ''''traitement du petit triangle 1_1'''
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
                        mul = Int((2 * Rnd()) + 1)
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
                ''''le petit triangle de droite est foncé'''''
                If trd2 = 0 Then
                    ' The blanking rules are the same as for the first form: a missing neighbour
                    ' turns its line into "/" with a disabled answer box.
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                ''''le petit triangle 1_1 est foncé'''''
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                ''''les deux petits triangles sont foncés''''
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ''''traitement des chiffres multiples '''
                If chiffremultiple = 1 Then
                    ' The multiple labels work the same way as in the first form and depend only
                    ' on this mode's trd2 and trh2 flags.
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

        ''''''l'un des autres triangle est foncé'''''
        If trg1 = 0 And trg2 = 0 Then
            '''''triangle à gauche??????'''''
            For a = 1 To 61
                ' The third mode runs only when neither side snap happened. The piece must be
                ' dropped about 53 pixels below a placed odd piece, and it is matched on that
                ' piece's b side.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Worked example: the partner is at Top 100, Left 50 and the piece
                                ' is dropped at Top 160, Left 47. Then 160 - 100 - 53 = 7 and 47 -
                                ' 50 = -3, so the piece snaps to Top 153, Left 50.
                                If triangle57_6.Top - ctrl.Top - 53 <= 10 And triangle57_6.Top - ctrl.Top - 53 >= -10 And triangle57_6.Left - ctrl.Left <= 10 And triangle57_6.Left - ctrl.Left >= -10 Then

                                    ' Only colours 3 or 4 accept the partner's b side, the same
                                    ' set the upper neighbour checks in the other modes use.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle57_6.Top = ctrl.Top + 53
                                        triangle57_6.Left = ctrl.Left
                                        triangle57_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle57_6.Top = triangle57_1.Top
                                        triangle57_6.Left = triangle57_1.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '''''triangle à droite???????'''''
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' The left neighbour must sit exactly 30 pixels to the left on
                                    ' its d side. Colours 1 to 4 accept it, and its number goes
                                    ' into chiffre3d.
                                    If triangle57_6.Left - 30 = ctrl2.Left And triangle57_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True

                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '''''triangle 1_1'????????????'''''

            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' The right neighbour must sit exactly 30 pixels to the right
                                    ' on its g side. Only colours 2 or 4 accept it.
                                    If triangle57_6.Left + 30 = ctrl3.Left And triangle57_6.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' chiffre4g is paired later with the piece's own d
                                            ' number 3 on the third line of this mode's form.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle57_6.Top = triangle57_1.Top
                                            triangle57_6.Left = triangle57_1.Left
                                            triangle57_6.Enabled = True

                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '''''triangle 3_1et1'''''
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The overlap rule is the same as in the earlier modes: a disabled
                                ' even-suffixed piece at exactly this position, other than
                                ' triangle57_6 itself, sends the piece back.
                                If triangle57_6.Top = ctrl4.Top And triangle57_6.Left = ctrl4.Left And ctrl4.Name <> "triangle57_6" Then

                                    triangle57_6.Enabled = True
                                    triangle57_6.Top = triangle57_1.Top
                                    triangle57_6.Left = triangle57_1.Left
                                    triangle57_6.Enabled = True

                                    Return

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '''traitement du triangle de droite dans la troisième fonction '''

            If trg3 = 1 Then
                ' The third-mode form pairs the partner's b number with own h number 6, the left
                ' neighbour with own g number 1, and the right neighbour with own d number 3.
                calcul3 = New calculseul
                calcul3.Show()


                '''''traitement grand triangle'''''

                If operation = 1 Then
                    ' The same operator rules as in the other forms: the partner comes first for
                    ' "+", the larger number first for "-" and ":", and a coin flip for "x".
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
                    mul = Int((2 * Rnd()) + 1)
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

                '''''traitement petit triangle à droite'''''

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
                        mul = Int((2 * Rnd()) + 1)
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
                ''''traitement du petit triangle 1_1'''''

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
                        mul = Int((2 * Rnd()) + 1)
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
                ''''le petit triangle de droite est foncé'''''

                If trd3 = 0 Then
                    ' The blanking is the same as for the other forms, here driven by trd3 and
                    ' trh3.
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                ''''le petit triangle 1_1 est foncé'''''

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                ''''les deux petits triangles sont foncés''''

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ''''traitement des chiffres multiples '''

                If chiffremultiple = 1 Then
                    ' The multiple labels follow the same rule, with m3 to m6 depending on this
                    ' mode's neighbour flags.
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

        ''''traitement pour que le petit triangle avec la réponse foncée soit déplacé ''''

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No mode snapped, so the piece goes back to triangle57_1's position; this handler did
            ' not disable it on this path, so it stays draggable.
            triangle57_6.Top = triangle57_1.Top
            triangle57_6.Left = triangle57_1.Left
        End If
        ' Reaching this point after a snap means every colour and overlap check passed, since each
        ' refusal returns earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The count rises by exactly one for each release that placed the piece, whichever
            ' mode did it, and the new value is shown in compteur.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
