' Handles the release of the mouse over one triangular puzzle piece and decides whether it snaps
' beside a piece already placed on Panel1, where a disabled control counts as placed. Three
' placement tests run in order: as a right-hand neighbour, as a left-hand neighbour, then 53 px
' below a piece. A success sets trg1, trg2 or trg3, which stops the later tests from running.
' After a snap, the piece's other sides are checked against further placed neighbours, and a drop
' onto a placed even-numbered piece is undone. A calculseul form then gets one arithmetic exercise
' per touching side. Data passes through shared fields: couleur1 and chiffre must be set before
' calling couleur_triangle and chiffrage, and couleur, chiffred, chiffreg and chiffreb are read
' straight after.
Imports System.Threading 'pour temporisation
Imports System.Media 'pour le son

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a button is released over triangle30_6. Every button except the right one goes
    ''' through all the placement tests below, using the piece's current Top and Left.
    ''' </summary>
    Private Sub triangle30_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_6.MouseUpEvent
        ' A right click hides this piece and shows triangle30_1 in front of the other controls.
        ' The placement checks below do not run afterwards.
        If e.button = 2 Then 'clic droit
            triangle30_6.Visible = False
            triangle30_1.Visible = True
            triangle30_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the shared _mouseDown flag, but the placement code still
        ' runs for any other non-right button.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are cleared on every release, so no result from an earlier drop carries
        ' into this one. The digit 1, 2 or 3 ties a flag to the placement test that uses it.
        trg1 = 0 'variable pour voir s'il y a déjà une pommette à gauche
        trd1 = 0 'variable pour voir s'il y a déjà une pommette à droite
        trh1 = 0 'variable pour voir s'il y a déjà une pommette en haut
        trg2 = 0 'variable pour voir s'il y a déjà une pommette à gauche
        trd2 = 0 'variable pour voir s'il y a déjà une pommette à droite
        trh2 = 0 'variable pour voir s'il y a déjà une pommette en haut
        trg3 = 0 'variable pour voir s'il y a déjà une pommette à gauche
        trd3 = 0 'variable pour voir s'il y a déjà une pommette à droite
        trh3 = 0 'variable pour voir s'il y a déjà une pommette en haut
        'ci-dessous mis en place les chiffres du total sur les triangles
        chiffre1g = 9
        ' These three lines set the numbers printed on this piece. The 9 is paired with a
        ' neighbour's right side, the 4 with a neighbour's left side and the 1 with a neighbour's
        ' bottom side; each exercise built below combines one of them with the neighbour's number.
        chiffre1d = 4
        chiffre1h = 1

        ' Pass 1 tries the 183 names triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5).
        ' For each name it walks every Panel1 control, and a name with no matching control is
        ' skipped without error.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height test accepts a drop only when the piece is more than one
                        ' triangle height above the top of socle1. A piece dropped lower is never
                        ' snapped by this pass.
                        If ctrl.Enabled = False And triangle30_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_3 becomes coul12_3d. The trailing letter picks which side
                            ' of the neighbour is looked up before couleur is tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The window is 10 px each way around the slot 30 px to the right of
                            ' the neighbour at the same Top. Example: a neighbour at Left 100, Top
                            ' 200 gives slot Left 130; a drop at Left 137, Top 195 differs by 7
                            ' and -5 and snaps, while a drop at Left 141 differs by 11 and does
                            ' not.
                            If triangle30_6.Top - ctrl.Top <= 10 And triangle30_6.Top - ctrl.Top >= -10 And triangle30_6.Left - (ctrl.Left + 30) <= 10 And triangle30_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The neighbour's right side is accepted only with colour code 2
                                ' or 4. Code 4 is accepted on every side in all three passes.
                                If couleur = 2 Or couleur = 4 Then 'si le chiffre colle avec la couleur
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre and its value is taken from
                                    ' chiffred. The value is copied into chiffre2d at once,
                                    ' because the next chiffrage call can overwrite chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap aligns the piece exactly, which the later neighbour
                                    ' tests need because they compare with plain equality.
                                    ' Disabling the piece marks it as placed, so later scans treat
                                    ' it like any other placed piece.
                                    triangle30_6.Top = ctrl.Top
                                    triangle30_6.Left = ctrl.Left + 30
                                    triangle30_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to the position of
                                    ' triangle30_1 and the handler ends: no form opens and the
                                    ' counter does not change.
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This runs only after a pass-1 snap. It looks for a placed odd-numbered piece whose Left
        ' is exactly 30 more at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' For that right-hand neighbour the left side ("g") is read. It
                                ' must have colour 1 or 4, and its number is later paired with
                                ' this piece's 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle30_6.Left + 30 = ctrl2.Left And triangle30_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The value is stored in chiffre3g and trd1 is set, which
                                        ' makes the form fill row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a second side undoes the whole placement:
                                        ' the position is reset and Enabled is restored so the
                                        ' piece can be dragged again. trg1 is still 1, but the
                                        ' handler exits before anything reads it.
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        triangle30_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' This is the same follow-up for a placed piece exactly 53 px higher (smaller Top) at the
        ' same Left.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact equality is used here because the piece has already been
                                ' snapped onto the grid by pass 1.
                                If triangle30_6.Top - 53 = ctrl3.Top And triangle30_6.Left = ctrl3.Left Then
                                    ' The bottom side ("b") of the piece above must have colour 3
                                    ' or 4. Its number goes to chiffre4b and is later paired with
                                    ' this piece's 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        triangle30_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' The overlap check runs whether or not pass 1 snapped. A disabled even-numbered piece
        ' (suffix 2, 4 or 6) at exactly the same Top and Left rejects the drop. triangle30_6 is
        ' itself even-numbered and disabled after a snap, so its own name is excluded.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle30_6.Top = ctrl4.Top And triangle30_6.Left = ctrl4.Left And ctrl4.Name <> "triangle30_6" Then
                                ' The piece is returned and re-enabled, and the handler ends
                                ' before any form opens or the counter changes.
                                triangle30_6.Enabled = True
                                triangle30_6.Top = triangle30_1.Top
                                triangle30_6.Left = triangle30_1.Left
                                triangle30_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' This block builds the exercise form for a pass-1 snap. Rows 1 to 3 hold the pairs
        ' (chiffre2d, chiffre1g), (chiffre3g, chiffre1d) and (chiffre4b, chiffre1h).
        If trg1 = 1 Then
            Dim calcul As New calculseul

            ' Show is modeless, so the form is already on screen while the labels below are
            ' filled.
            calcul.Show()
            ' operation selects the sign, and each row repeats the same four-way choice. With "+"
            ' the neighbour's number is written first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the larger number first so the result is not negative; on a tie
                ' the piece's own number is written first. Example: chiffre2d = 3 and chiffre1g =
                ' 9 give "9 - 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields 1 or 2,
                ' so the two factors come out in either order.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders the pair like subtraction, larger first. Example: 4 and 9 give
                ' "9 : 4".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour was found. Its operands are that
            ' neighbour's left number and this piece's 4.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random order, independently of row 1.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"

                End If
            End If

            ' Row 3 is filled only when the piece above matched. Its operands are that piece's
            ' bottom number and this piece's 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour is marked "/" and its answer box is disabled, so nothing can
            ' be typed there. Row 1 always exists, because the form is only built after a snap.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' When rows 2 and 3 are both absent the total box is disabled as well, which leaves a
            ' single exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operands of each filled row get the nombrechiffre
            ' prefix. Rows marked "/" get no prefix.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Pass 2 runs only when pass 1 did not snap. It tests the slot 30 px to the left of each
        ' placed odd-numbered piece, with the same ±10 px window and height limit. Example: a
        ' neighbour at Left 100 gives slot 70, and a drop at Left 64 (difference -6) snaps.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_6.Top < socle1.Top - triangle1_1.Height Then


                                ' Here the neighbour lies to the right, so its left side "g" is
                                ' read. It must have colour 1 or 4, and its number is paired with
                                ' this piece's 4 (chiffre1d).
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle30_6.Top - ctrl.Top <= 10 And triangle30_6.Top - ctrl.Top >= -10 And triangle30_6.Left - (ctrl.Left - 30) <= 10 And triangle30_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then 'si le chiffre colle avec la couleur
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The value is saved as chiffre2g before the piece is
                                        ' aligned to Left ctrl.Left - 30 and disabled as placed.
                                        chiffre2g = chiffreg
                                        triangle30_6.Top = ctrl.Top
                                        triangle30_6.Left = ctrl.Left - 30
                                        triangle30_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a pass-2 snap, a piece exactly 30 px to the left at the same Top is checked on
            ' its right side "d". It must have colour 2 or 4, and its number is paired with this
            ' piece's 9.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle30_6.Left - 30 = ctrl2.Left And triangle30_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece exactly 53 px higher at the same Left is checked as in pass 1, and its
            ' value is also stored in chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle30_6.Top - 53 = ctrl3.Top And triangle30_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection is the same as in pass 1. It runs only when pass 1 did not
            ' snap, whether or not pass 2 did.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle30_6.Top = ctrl4.Top And triangle30_6.Left = ctrl4.Left And ctrl4.Name <> "triangle30_6" Then
                                    triangle30_6.Enabled = True
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    triangle30_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' This is the form for pass 2, with rows (chiffre2g, chiffre1d), (chiffre3d,
            ' chiffre1g) and (chiffre4b, chiffre1h). Example for operation 2 with chiffre2g = 7: 7
            ' is greater than 4, so row 1 reads "7 - 4".
            If trg2 = 1 Then


                Dim calcul As New calculseul

                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"

                End If

                ' Row 2 comes from the left-hand neighbour found in the follow-up check. When
                ' there is none, it gets "/" below.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If

                ' The placeholders work as in pass 1 but depend on the pass-2 flags.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Pass 3 runs only when neither side test snapped. It tests the slot 53 px below each
        ' placed odd-numbered piece, with ±10 px on both axes. Example: a neighbour at Top 200,
        ' Left 100 and a drop at Top 258, Left 96 give 5 and -4, so the piece snaps to Top 253,
        ' Left 100.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_6.Top < socle1.Top - triangle1_1.Height Then


                                ' The piece above touches this one through its bottom side "b". It
                                ' must have colour 3 or 4, and its number is paired with this
                                ' piece's 1.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle30_6.Top - ctrl.Top - 53 <= 10 And triangle30_6.Top - ctrl.Top - 53 >= -10 And triangle30_6.Left - ctrl.Left <= 10 And triangle30_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then 'si le chiffre colle avec la couleur
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Aligning to exactly ctrl.Top + 53 puts the piece on the
                                        ' grid that the two exact side checks below rely on.
                                        triangle30_6.Top = ctrl.Top + 53
                                        triangle30_6.Left = ctrl.Left
                                        triangle30_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a pass-3 snap, the piece exactly 30 px to the left is checked on its right
            ' side, as in pass 2.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle30_6.Left - 30 = ctrl2.Left And triangle30_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Next, the piece exactly 30 px to the right is checked on its left side "g", which
            ' must have colour 1 or 4. In this pass trh3 marks a right-hand neighbour, not one
            ' above, and the number goes to chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle30_6.Left + 30 = ctrl3.Left And triangle30_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap rejection here runs only when neither side pass snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_6.Top = ctrl4.Top And triangle30_6.Left = ctrl4.Left And ctrl4.Name <> "triangle30_6" Then
                                    triangle30_6.Enabled = True
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    triangle30_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' This is the form for pass 3, with rows (chiffre2b, chiffre1h), (chiffre3d,
            ' chiffre1g) and (chiffre4g, chiffre1d). The sign choice per operation is the same as
            ' in the other passes.
            If trg3 = 1 Then


                Dim calcul As New calculseul

                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"

                End If

                ' Row 2 uses the left-hand neighbour's right number against this piece's 9.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"

                    End If
                End If

                ' Row 3 uses the right-hand neighbour's left number against this piece's 4.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If

                ' Missing rows and the total box are handled as in the other passes, based on trd3
                ' and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' When no pass snapped, the piece goes back to the position of triangle30_1 and no
        ' exercise form is opened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_6.Top = triangle30_1.Top
            triangle30_6.Left = triangle30_1.Left

        End If
        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. Rejected drops
        ' leave through Exit Sub earlier and never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
