' Handles the release of the draggable piece triangle44_3 on Panel1. It tries to attach the piece
' to a piece already placed, checks the piece's other touching edges, and opens a calculseul form
' with one arithmetic row for each touching edge. Three attempts run in order: right of an anchor,
' left of an anchor, then above an anchor. Each later attempt runs only when the earlier ones set
' no flag (trg1, trg2). Every check passes a key through the shared fields couleur1 and chiffre to
' couleur_triangle() and chiffrage(), then reads back couleur, chiffred, chiffreg or chiffreh. A
' rejected edge or an overlap sends the piece back to triangle44_2's position and ends the handler
' before any form opens or the counter moves.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle44_3. e.button 2 is the right button and 1
    ''' the left, as the checks below use them. A release with any other button skips both branches
    ''' and goes straight to the placement checks, leaving _mouseDown as it was.
    ''' </summary>
    Private Sub triangle44_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_3.MouseUpEvent


        ' Three form variables are declared, one per attempt. At most one form is created per
        ' release, because the second attempt needs trg1 = 0 and the third needs trg1 = 0 and trg2
        ' = 0.
        Dim calculs1 As calculseul
        Dim calculs2 As calculseul
        Dim calculs3 As calculseul
        ' The right button does not place the piece; it hides triangle44_3 and shows triangle44_4 in
        ' its place, and the placement checks below do not run for triangle44_3.
        If e.button = 2 Then
            triangle44_3.Visible = False
            triangle44_4.Visible = True
            triangle44_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The trg, trd and trh flags are not local to this handler, so all nine are zeroed on each
        ' release. Otherwise a neighbour accepted on an earlier drop could add a row to this
        ' drop's form, or raise the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own values. chiffre1g is paired with a piece to its left,
        ' chiffre1d with a piece to its right, and chiffre1b with the piece beneath it. For
        ' example, with operation 1, an anchor value of 4 on the first attempt gives the row 4 +
        ' 6.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1b = 3
        ' Builds every name from triangle1_2 to triangle61_6, with even suffixes only. For each
        ' name it walks all of Panel1.Controls, so only controls whose name fits this pattern
        ' exactly can become anchors. The loop does not stop after a match; every control is
        ' visited.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                '«««««  gauche  »»»»»
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece that is already on the board, since this
                        ' handler disables triangle44_3 itself when it snaps. Only such pieces
                        ' lying above the line socle1.Top - triangle1_1.Height can be the first
                        ' anchor; the neighbour scans below have no height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            'couleur triangle
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            'position du triangle par rapport à la valeur
                            If triangle44_3.Top - ctrl.Top <= 10 And triangle44_3.Top - ctrl.Top >= -10 And triangle44_3.Left - (ctrl.Left + 30) <= 10 And triangle44_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's d edge only codes 1 and 4 are accepted. Any
                                ' disabled candidate inside the window with another code rejects
                                ' the drop at once, even if a later control would have fitted.
                                If couleur = 1 Or couleur = 4 Then
                                    'chiffrage
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is fed through the shared chiffre field, the
                                    ' same way couleur_triangle() is fed through couleur1. Its
                                    ' chiffred result is kept in chiffre2d, which becomes row 1 of
                                    ' calculs1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    'position du triangle
                                    triangle44_3.Top = ctrl.Top
                                    triangle44_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Because its own
                                    ' name, triangle44_3, has an odd suffix, the overlap scan
                                    ' later has to exclude it by name.
                                    triangle44_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected anchor returns the piece to triangle44_2's
                                    ' coordinates and leaves. No form is opened and the counter
                                    ' does not move.
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '»»»  droite  «««««
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                'couleur triangle
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                'position du triangle par rapport à la valeur
                                If triangle44_3.Left + 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'chiffrage
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand source for row 2,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with an unaccepted code undoes the whole
                                        ' placement. The piece moves back and is enabled again,
                                        ' and Exit Sub skips the form even though trg1 is already
                                        ' 1.
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        triangle44_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '°°°haut°°°°
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                'couleur triangle
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                'position du triangle par rapport à la valeur
                                If triangle44_3.Top + 53 = ctrl3.Top And triangle44_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        'chiffrage
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' As with the side neighbour, a bad code here cancels the
                                        ' snap and re-enables the piece before leaving.
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        triangle44_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' sol
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle44_3 matches this name pattern and is disabled once snapped,
                            ' so without the name test it would always collide with itself.
                            If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle44_3" Then
                                ' The piece is enabled before and after the move, so it ends up
                                ' enabled at triangle44_2's position. Exit Sub prevents the form
                                ' and the counter update.
                                triangle44_3.Enabled = True
                                triangle44_3.Top = triangle44_2.Top
                                triangle44_3.Left = triangle44_2.Left
                                triangle44_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ''''''''' appel calculs''''''''''''''''''

        If trg1 = 1 Then
            calculs1 = New calculseul
            calculs1.Show()
            ' Opening a form always starts Timer2 and sets valide to "1"; each of the three
            ' attempts repeats these two steps.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sign for each row: 1 gives +, 2 gives -, 3 gives x and 4 gives
            ' :. Any other value leaves that row's operands and sign as the new form has them.
            If operation = 1 Then
                calculs1.chiffre1.Text = chiffre2d
                calculs1.chiffre2.Text = chiffre1g
                calculs1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the value that wins the > comparison first, so the shown
                ' difference is not negative. For example, chiffre2d 4 and chiffre1g 6 display as
                ' 6 - 4. Equal values take the Else branch and show the same numbers.
                If chiffre2d > chiffre1g Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int((2 * Rnd()) + 1) is
                ' 1 or 2 with equal chance. That draw decides the order of the two factors.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If

                calculs1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands the same way as subtraction. For example, 2 and 6
                ' display as 6 : 2.
                If chiffre2d > chiffre1g Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = ":"
            End If
            ' Row 2 is written only when a right-hand neighbour was accepted. It pairs chiffre3g
            ' with chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculs1.chiffre3.Text = chiffre3g
                    calculs1.chiffre4.Text = chiffre1d
                    calculs1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so the rows of one multiplication form
                    ' can be ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If

                    calculs1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower piece's chiffre4h with chiffre1b, with the same four sign
            ' branches.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculs1.chiffre5.Text = chiffre4h
                    calculs1.chiffre6.Text = chiffre1b
                    calculs1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculs1.chiffre5.Text = chiffre4h
                        calculs1.chiffre6.Text = chiffre1b
                    Else
                        calculs1.chiffre5.Text = chiffre1b
                        calculs1.chiffre6.Text = chiffre4h
                    End If
                    calculs1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs1.chiffre5.Text = chiffre4h
                        calculs1.chiffre6.Text = chiffre1b
                    Else
                        calculs1.chiffre5.Text = chiffre1b
                        calculs1.chiffre6.Text = chiffre4h
                    End If
                    calculs1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculs1.chiffre5.Text = chiffre4h
                        calculs1.chiffre6.Text = chiffre1b
                    Else
                        calculs1.chiffre5.Text = chiffre1b
                        calculs1.chiffre6.Text = chiffre4h
                    End If
                    calculs1.signe3.Text = ":"

                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its result. The result
            ' field is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculs1.chiffre3.Text = "/"
                calculs1.chiffre4.Text = "/"
                calculs1.resultat2.Text = "/"
                calculs1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculs1.chiffre5.Text = "/"
                calculs1.chiffre6.Text = "/"
                calculs1.resultat3.Text = "/"
                calculs1.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when row 1 stands alone. With at least one
            ' extra row it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculs1.total.Text = "/"
                calculs1.total.Enabled = False
            End If
            'effacer x tableau
            If chiffremultiple = 1 Then
                calculs1.m1.Text = nombrechiffre & " x"
                calculs1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculs1.m3.Text = nombrechiffre & " x"
                    calculs1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculs1.m5.Text = nombrechiffre & " x"
                    calculs1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '««««««gauche»»»»»»»

        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'couleur triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                'position du triangle par rapport à la valeur
                                If triangle44_3.Top - ctrl.Top <= 10 And triangle44_3.Top - ctrl.Top >= -10 And triangle44_3.Left - (ctrl.Left - 30) <= 10 And triangle44_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'chiffrage
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        'position du triangle
                                        triangle44_3.Top = ctrl.Top
                                        triangle44_3.Left = ctrl.Left - 30
                                        triangle44_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. It is not among the
                                        ' fields cleared at the start, so once set it stays 1 for
                                        ' later releases.
                                        gauche = 1
                                    Else
                                        ' Rejection here leaves without re-enabling the piece and
                                        ' without a form.
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '»»»droite«««««
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    'couleur triangle
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'position du triangle par rapport à la valeur
                                    If triangle44_3.Left - 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'chiffrage
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first attempt, a bad neighbour code undoes
                                            ' the snap even though trg2 is already 1.
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '°°°haut°°°°
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    'couleur triangle
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    'position du triangle par rapport à la valeur
                                    If triangle44_3.Top + 53 = ctrl3.Top And triangle44_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            'chiffrage
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' sol
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle44_3" Then
                                    triangle44_3.Enabled = True
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    triangle44_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ''''''''' appel calculs''''''''''''''''''
            If trg2 = 1 Then
                ' calculs2 mirrors calculs1, but row 1 pairs the anchor's chiffre2g with
                ' chiffre1d, the edge facing the anchor on this side.
                calculs2 = New calculseul
                calculs2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculs2.chiffre1.Text = chiffre2g
                    calculs2.chiffre2.Text = chiffre1d
                    calculs2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g 5 and chiffre1d 2 display as 5 - 2. If
                    ' chiffre2g were 1, the order would flip to 2 - 1.
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g

                    End If
                    calculs2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If

                    calculs2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = ":"

                End If
                ' Row 2 here pairs chiffre3d from the left-hand neighbour with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculs2.chiffre3.Text = chiffre3d
                        calculs2.chiffre4.Text = chiffre1g
                        calculs2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If

                        calculs2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = ":"

                    End If
                End If

                ' Row 3 is built exactly as in calculs1, from chiffre4h and chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculs2.chiffre5.Text = chiffre4h
                        calculs2.chiffre6.Text = chiffre1b
                        calculs2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculs2.chiffre5.Text = chiffre4h
                            calculs2.chiffre6.Text = chiffre1b
                        Else
                            calculs2.chiffre5.Text = chiffre1b
                            calculs2.chiffre6.Text = chiffre4h
                        End If
                        calculs2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs2.chiffre5.Text = chiffre4h
                            calculs2.chiffre6.Text = chiffre1b
                        Else
                            calculs2.chiffre5.Text = chiffre1b
                            calculs2.chiffre6.Text = chiffre4h
                        End If
                        calculs2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculs2.chiffre5.Text = chiffre4h
                            calculs2.chiffre6.Text = chiffre1b
                        Else
                            calculs2.chiffre5.Text = chiffre1b
                            calculs2.chiffre6.Text = chiffre4h
                        End If
                        calculs2.signe3.Text = ":"
                    End If
                End If
                ' The same "/" filling and disabling rules apply to calculs2's missing rows and
                ' total.
                If trd2 = 0 Then
                    calculs2.chiffre3.Text = "/"
                    calculs2.chiffre4.Text = "/"
                    calculs2.resultat2.Text = "/"
                    calculs2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs2.chiffre5.Text = "/"
                    calculs2.chiffre6.Text = "/"
                    calculs2.resultat3.Text = "/"
                    calculs2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs2.total.Text = "/"
                    calculs2.total.Enabled = False
                End If
                'effacer x tableau
                If chiffremultiple = 1 Then
                    calculs2.m1.Text = nombrechiffre & " x"
                    calculs2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculs2.m3.Text = nombrechiffre & " x"
                        calculs2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculs2.m5.Text = nombrechiffre & " x"
                        calculs2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ''««««««milieu»»»»»»»
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                'couleur triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                'position du triangle par rapport à la valeur
                                If triangle44_3.Top - ctrl.Top + 53 <= 10 And triangle44_3.Top - ctrl.Top + 53 >= -10 And triangle44_3.Left - ctrl.Left <= 10 And triangle44_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        'chiffrage
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row 1 of calculs3, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        'position du triangle
                                        triangle44_3.Top = ctrl.Top - 53
                                        triangle44_3.Left = ctrl.Left
                                        triangle44_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A bad h code sends the piece back and leaves, with no
                                        ' form.
                                        triangle44_3.Top = triangle44_2.Top
                                        triangle44_3.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '»»»»»droite«««««
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    'couleur triangle
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    'position du triangle par rapport à la valeur
                                    If triangle44_3.Left - 30 = ctrl2.Left And triangle44_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'chiffrage
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ''««««««««««gauche»»»»»»»»
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    'couleur triangle
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    'position du triangle par rapport à la valeur
                                    If triangle44_3.Left + 30 = ctrl3.Left And triangle44_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'chiffrage
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle44_3.Top = triangle44_2.Top
                                            triangle44_3.Left = triangle44_2.Left
                                            triangle44_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' sol
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_3.Top = ctrl4.Top And triangle44_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle44_3" Then
                                    triangle44_3.Enabled = True
                                    triangle44_3.Top = triangle44_2.Top
                                    triangle44_3.Left = triangle44_2.Left
                                    triangle44_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ''''''''' appel calculs''''''''''''''''''
            If trg3 = 1 Then
                ' calculs3 is filled the same way. Row 1 uses chiffre2h and chiffre1b, and row 2
                ' uses chiffre3d and chiffre1g when trd3 is 1.
                calculs3 = New calculseul
                calculs3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculs3.chiffre1.Text = chiffre2h
                    calculs3.chiffre2.Text = chiffre1b
                    calculs3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculs3.chiffre1.Text = chiffre2h
                        calculs3.chiffre2.Text = chiffre1b
                    Else
                        calculs3.chiffre1.Text = chiffre1b
                        calculs3.chiffre2.Text = chiffre2h
                    End If
                    calculs3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs3.chiffre1.Text = chiffre2h
                        calculs3.chiffre2.Text = chiffre1b
                    Else
                        calculs3.chiffre1.Text = chiffre1b
                        calculs3.chiffre2.Text = chiffre2h
                    End If
                    calculs3.signe1.Text = "x"
                ElseIf operation = 4 Then


                    If chiffre2h > chiffre1b Then
                        calculs3.chiffre1.Text = chiffre2h
                        calculs3.chiffre2.Text = chiffre1b
                    Else
                        calculs3.chiffre1.Text = chiffre1b
                        calculs3.chiffre2.Text = chiffre2h
                    End If
                    calculs3.signe1.Text = ":"


                End If
                If trd3 = 1 Then


                    If operation = 1 Then
                        calculs3.chiffre3.Text = chiffre3d
                        calculs3.chiffre4.Text = chiffre1g
                        calculs3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = ":"


                    End If
                End If

                ''""""""""""""""""""haut"""""""""""""""""""""
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre5.Text = chiffre4h
                        calculs3.chiffre6.Text = chiffre1b
                        calculs3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculs3.chiffre5.Text = chiffre4h
                            calculs3.chiffre6.Text = chiffre1b
                        Else
                            calculs3.chiffre5.Text = chiffre1b
                            calculs3.chiffre6.Text = chiffre4h
                        End If
                        calculs3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs3.chiffre5.Text = chiffre4h
                            calculs3.chiffre6.Text = chiffre1b
                        Else
                            calculs3.chiffre5.Text = chiffre1b
                            calculs3.chiffre6.Text = chiffre4h
                        End If
                        calculs3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculs3.chiffre5.Text = chiffre4h
                            calculs3.chiffre6.Text = chiffre1b
                        Else
                            calculs3.chiffre5.Text = chiffre1b
                            calculs3.chiffre6.Text = chiffre4h
                        End If
                        calculs3.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and the total are blanked and disabled by the same rules as the
                ' other two forms.
                If trd3 = 0 Then
                    calculs3.chiffre3.Text = "/"
                    calculs3.chiffre4.Text = "/"
                    calculs3.resultat2.Text = "/"
                    calculs3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs3.chiffre5.Text = "/"
                    calculs3.chiffre6.Text = "/"
                    calculs3.resultat3.Text = "/"
                    calculs3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs3.total.Text = "/"
                    calculs3.total.Enabled = False
                End If
                'effacer x tableau
                If chiffremultiple = 1 Then
                    calculs3.m1.Text = nombrechiffre & " x"
                    calculs3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculs3.m3.Text = nombrechiffre & " x"
                        calculs3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculs3.m5.Text = nombrechiffre & " x"
                        calculs3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '''''''compteurtriangle'''''''''
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was accepted by any attempt, so the piece goes back to triangle44_2's
        ' position. Every Enabled = False above comes with a flag set to 1, so on this path the
        ' piece was never disabled and its Enabled state is left as is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_3.Top = triangle44_2.Top
            triangle44_3.Left = triangle44_2.Left
        End If
    End Sub
End Class
