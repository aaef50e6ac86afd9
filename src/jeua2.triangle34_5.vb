' Handles the release of the triangle34_5 piece on Panel1: it tries to snap the piece against an
' already placed piece and checks that each touching edge has an accepted couleur code. On success
' it opens a calculseul form filled with one to three number pairs and the operator chosen by
' operation. Three placements are tried in turn: the anchor on one side, the anchor on the other
' side, then the anchor below. Each later attempt runs only if the earlier ones did not snap, and
' each is followed by checks of the remaining edges and an overlap guard. couleur1 and chiffre are
' set just before couleur_triangle and chiffrage are called, and couleur and chiffred, chiffreg or
' chiffreh are read right after. Any mismatch or overlap sends the piece to triangle34_2's
' position and ends the handler.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works only from the piece's current Top and Left and from the disabled pieces on Panel1.
    ''' Every release other than the right button ends with the piece either snapped and disabled,
    ''' or put back at triangle34_2's position and enabled.
    ''' </summary>
    Private Sub triangle34_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_5.MouseUpEvent
        ' Right button hides this piece and shows triangle34_6 on top in its place. The handler
        ' leaves here, so the snap checks below do not run for triangle34_5.
        If e.button = 2 Then
            triangle34_5.Visible = False
            triangle34_6.Visible = True
            triangle34_6.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. Any other non-right button still falls
        ' through to the snap checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are shared fields, so they are cleared on every release before any attempt
        ' runs. For attempts 1 to 3, trg marks the snap itself, and trd and trh mark the extra
        ' neighbours matched after it. Leftover values from an earlier drop would otherwise fill
        ' rows of the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed operands of this piece, paired on the form with the neighbours' values.
        ' For example, with operation 1 and a first-attempt neighbour value chiffre2d of 5, row
        ' one shows 5 + 3.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1b = 8

        ' First attempt: every even-suffix name from triangle1_2 to triangle61_6 is built, and
        ' each name costs a full pass over Panel1.Controls. Only a disabled control whose Top lies
        ' above socle1.Top minus triangle1_1.Height can anchor this snap.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. couleur_triangle runs for every
                            ' candidate that passes the filter, before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the spot 30 pixels right
                            ' of the candidate, at its Top. For example, a candidate at Left 100,
                            ' Top 200 accepts a drop at Left 121, Top 195 (offsets -9 and -5), but
                            ' not one at Left 141 (offset 11).
                            If triangle34_5.Top - ctrl.Top <= 10 And triangle34_5.Top - ctrl.Top >= -10 And (triangle34_5.Left - (ctrl.Left + 30) <= 10 And triangle34_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 3 or 4 is accepted on this edge. Any other value on
                                ' a piece within reach sends the piece to triangle34_2's position
                                ' and ends the handler without trying the other placements. The
                                ' piece is still enabled at this point, so Enabled is left alone.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle34_5.Top = ctrl.Top
                                    triangle34_5.Left = ctrl.Left + 30
                                    ' Disabling records this piece as placed, the same state these
                                    ' loops use to recognise neighbours. The failure branches
                                    ' further down undo it by setting Enabled back to True.
                                    triangle34_5.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second check for the first attempt: a disabled even-suffix piece exactly 30 pixels to
        ' the right at the same Top, read through its g key. There is no tolerance and no socle1
        ' filter here. triangle34_5 has suffix 5, so these even loops never visit it.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle34_5.Left + 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
                                    ' A wrong couleur here undoes the snap: the piece returns to
                                    ' triangle34_2's position and is re-enabled. The Exit Sub also
                                    ' means no form opens and the counter is not advanced.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        triangle34_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check: a disabled piece exactly 53 pixels lower at the same Left, read through its
        ' h key and accepted with couleur 1 or 4. A match supplies chiffre4h, which is paired with
        ' chiffre1b on the form's third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle34_5.Top + 53 = ctrl3.Top And triangle34_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        triangle34_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the odd suffixes 1, 3 and 5: if another disabled piece already sits
        ' at exactly this Top and Left, the drop is refused. This guard also runs when nothing
        ' snapped, and its Exit Sub then skips the second and third attempts as well.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If (triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left) And Not ctrl4.name = "triangle34_5" Then
                                triangle34_5.Enabled = True
                                triangle34_5.Top = triangle34_2.Top
                                triangle34_5.Left = triangle34_2.Left
                                triangle34_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is created only after the neighbour checks and the overlap guard have passed,
        ' so a refused drop never opens one.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' Row one pairs the anchor's chiffre2d with chiffre1g. Subtraction and division place
            ' the larger value first by the > comparison; for example, chiffre2d 2 and chiffre1g 3
            ' with operation 4 gives 3 : 2. Equal values take the Else order.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then

                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Multiplication picks the order at random. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2, and 1 keeps the anchor's value first.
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

                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"
            End If

            ' Rows two and three follow the same operator rules with the values found by the later
            ' checks: chiffre3g against chiffre1d, and chiffre4h against chiffre1b.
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

            If trh1 = 1 Then

                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If

                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" and its result box is disabled. When both
            ' extra rows are missing, the total box is disabled too, leaving only row one to
            ' answer.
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

            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of row one and of each filled extra row show
            ' nombrechiffre followed by " x". Labels of blanked rows are not touched.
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
        ' Second attempt, run only when the first did not snap. The anchor must sit about 30
        ' pixels to the right of the drop spot, within the same 10-pixel tolerance and socle1
        ' filter. It is read through its g key, with couleur 2 or 4 accepted.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle34_5.Top - ctrl.Top <= 10 And triangle34_5.Top - ctrl.Top >= -10 And (triangle34_5.Left - (ctrl.Left - 30) <= 10 And triangle34_5.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' The snap places the piece exactly 30 pixels left of the
                                        ' anchor. The exact-offset checks that follow therefore
                                        ' see the anchor at Left + 30.
                                        triangle34_5.Top = ctrl.Top
                                        triangle34_5.Left = ctrl.Left - 30
                                        triangle34_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This mirrors the first attempt's side check: a disabled piece exactly 30 pixels to
            ' the left, read through its d key with couleur 3 or 4, supplies chiffre3d for row
            ' two.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_5.Left - 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same below-neighbour check as in the first attempt (53 pixels down, h
            ' key, couleur 1 or 4), recorded in trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle34_5.Top + 53 = ctrl3.Top And triangle34_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard. When this attempt did not snap, its Exit Sub also
            ' skips the third attempt.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left) And Not ctrl4.name = "triangle34_5" Then
                                    triangle34_5.Enabled = True
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    triangle34_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here row one pairs chiffre2g with chiffre1d and row two pairs chiffre3d with
            ' chiffre1g, the reverse sides of the first attempt. Row three is again chiffre4h
            ' against chiffre1b.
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

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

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

        ' Third attempt, run only when neither side snapped. The anchor must be about 53 pixels
        ' below the drop spot at about the same Left, each within 10 pixels, and is read through
        ' its h key with couleur 1 or 4. For example, an anchor at Top 300 accepts a drop at Top
        ' 250, because 250 - 300 + 53 = 3, and snaps the piece to Top 247.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle34_5.Top - ctrl.Top + 53 <= 10 And triangle34_5.Top - ctrl.Top + 53 >= -10 And (triangle34_5.Left - ctrl.Left <= 10 And triangle34_5.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle34_5.Top = ctrl.Top - 53
                                        triangle34_5.Left = ctrl.Left
                                        triangle34_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_5.Top = triangle34_2.Top
                                        triangle34_5.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping above a piece, the side neighbours are checked at exactly 30 pixels
            ' to the left (d key, couleur 3 or 4) and exactly 30 pixels to the right (g key,
            ' couleur 2 or 4).
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_5.Left - 30 = ctrl2.Left And triangle34_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_5.Left + 30 = ctrl3.Left And triangle34_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_5.Top = triangle34_2.Top
                                            triangle34_5.Left = triangle34_2.Left
                                            triangle34_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard, run whether or not the third attempt snapped.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle34_5.Top = ctrl4.Top And triangle34_5.Left = ctrl4.Left) And Not ctrl4.name = "triangle34_5" Then
                                    triangle34_5.Enabled = True
                                    triangle34_5.Top = triangle34_2.Top
                                    triangle34_5.Left = triangle34_2.Left
                                    triangle34_5.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs chiffre2h with chiffre1b. Row two shows chiffre3d with chiffre1g when
            ' trd3 is set, and row three depends on trh3.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b

                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b

                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b

                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If
                    calcul.signe1.Text = ":"
                End If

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

                If trh3 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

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
        ' A snap in any attempt counts one more placed piece and shows the running total in
        ' compteur. A drop that reaches this point without snapping is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attempt snapped and no branch exited, so the piece goes back to triangle34_2's
        ' position. It is still enabled there and can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle34_5.Top = triangle34_2.Top
            triangle34_5.Left = triangle34_2.Left
        End If

    End Sub
End Class
