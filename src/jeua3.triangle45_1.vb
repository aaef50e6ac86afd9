' Handles the mouse release on the draggable piece triangle45_1 inside Panel1. A right click swaps
' it for triangle45_2. Any other release tries to snap it beside an already placed triangle and
' then opens a calculseul window filled with number pairs. Placed pieces are recognised by being
' disabled, so a snapped piece is disabled too and counts as placed in later searches. Three
' searches run in order (right side, left side, then above), and each later one runs only if the
' earlier ones snapped nothing. Matches are recorded in shared flag and chiffre fields that the
' window code reads, while a rejected colour or an overlap sends the piece to triangle45_2's
' position and ends the handler.
Imports System.Math
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each neighbour lookup follows the same steps: build a control name, find it in
    ''' Panel1.Controls and require it to be disabled. It then sets couleur1 and calls
    ''' couleur_triangle before testing couleur, and sets chiffre and calls chiffrage before copying
    ''' chiffred, chiffreg or chiffreh. The order matters because couleur and the chiffre results
    ''' are shared fields read right after those calls.
    ''' </summary>
    Private Sub triangle45_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_1.MouseUpEvent
        '-----------------------------------------Action effectuée sur bouton droit de la souris------------------------------
        If e.button = 2 Then
            triangle45_1.Visible = False
            triangle45_2.Visible = True
            triangle45_2.BringToFront()
            Return
        End If

        '-----------------------------------------Action effectuée sur bouton gauche de la souris----------------------------
        If e.button = 1 Then
            _mouseDown = False
        End If


        '---------------------------------------------------RECHERCHE 1 piece à droite-----------------------------------------------------
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed values for triangle45_1's own sides, each paired in the window with a neighbour
        ' value: chiffre1g (2) with a d value, chiffre1d (8) with a g value, and chiffre1b (2)
        ' with an h value.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 2

        ' Candidates are triangle1_2 through triangle61_6 with an even suffix of 2, 4 or 6. For
        ' each of these 183 names, every control in Panel1 is compared by Name.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls          'démarrage de la boucle
                    If ctrl.Name = triangle Then       'Elément qui cherche
                        ' Only placed (disabled) pieces whose Top is smaller than socle1.Top minus
                        ' one triangle1_1 height can be the first neighbour. The later
                        ' exact-position lookups for second and third neighbours do not apply this
                        ' limit.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle7_4 gives couleur1 = "coul7_4d". The trailing d, g or h
                            ' selects which side of that neighbour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The piece must lie within 10 pixels, in both directions, of the spot
                            ' 30 pixels right of the candidate at the same Top. Example: with a
                            ' candidate at Left 100, Top 200, a drop at Left 137, Top 195 gives
                            ' 137-130 = 7 and 195-200 = -5. Both are in range, so the piece snaps
                            ' to Left 130, Top 200.
                            If (triangle45_1.Top - ctrl.Top <= 10 And triangle45_1.Top - ctrl.Top >= -10) And (triangle45_1.Left - (ctrl.Left + 30) <= 10 And triangle45_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this side any couleur from 1 to 4 is accepted; any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' chiffred is read right after chiffrage and copied to
                                    ' chiffre2d, the neighbour value of row 1 in the window.
                                    chiffre2d = chiffred


                                    ' Aligning exactly on the candidate (Left + 30, same Top) is
                                    ' what the exact-equality lookups below depend on. Disabling
                                    ' the piece makes it count as placed for later drops.
                                    triangle45_1.Top = ctrl.Top
                                    triangle45_1.Left = ctrl.Left + 30
                                    triangle45_1.Enabled = False
                                    ' The scan keeps going after a match, so another candidate
                                    ' within 10 pixels of the new position can match again and
                                    ' overwrite the snap and chiffre2d.
                                    trg1 = 1

                                Else
                                    ' With a rejected colour the piece jumps to triangle45_2's Top
                                    ' and Left. The handler then ends with nothing counted and no
                                    ' window shown.
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    Return
                                End If
                            End If
                        End If
                    End If

                Next

            Next
        Next


        ' The second neighbour is looked up only after a right-side snap: a placed piece exactly
        ' 30 pixels right of triangle45_1 on the same Top, checked on its g side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls          'démarrage de la boucle
                        If ctrl2.Name = triangle2 Then       'Elément qui cherche
                            If Not ctrl2.Enabled Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' This is an exact equality, not a tolerance, because triangle45_1
                                ' was just aligned to its neighbour; a piece one pixel off is not
                                ' found and row 2 stays empty.
                                If (triangle45_1.Left + 30) = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then

                                    ' This side accepts only couleur 2 or 4. Any other value
                                    ' undoes the snap and re-enables triangle45_1 so it can be
                                    ' dragged again.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg

                                        ' trd1 switches on row 2 of the window, using chiffre3g.
                                        trd1 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        triangle45_1.Enabled = True
                                        Return

                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next
        End If
        '----------------------------------------------------fin recherche 1 piece droite-------------------------------------------------------------------------


        '---------------------------------------------------RECHERCHE 2 piece du haut-----------------------------------------------------
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls          'démarrage de la boucle
                        If ctrl3.Name = triangle3 Then       'Elément qui cherche
                            If Not ctrl3.Enabled Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                If (triangle45_1.Top + 53) = ctrl3.Top And triangle45_1.Left = ctrl3.Left Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh

                                        ' trh1 switches on row 3 of the window, using chiffre4h.
                                        trh1 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        triangle45_1.Enabled = True
                                        Return

                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' The overlap check runs on every release that was not a right click, whether or not a
        ' snap happened. If any placed piece with an odd suffix (1, 3 or 5) sits at exactly
        ' triangle45_1's Top and Left, the piece is sent back and the handler ends before a window
        ' opens.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls          'démarrage de la boucle
                    If ctrl4.Name = triangle4 Then       'Elément qui cherche
                        If Not ctrl4.Enabled Then

                            ' The Name test excludes triangle45_1 itself, which this loop reaches
                            ' at h = 45, i = 1 and which is disabled after a snap. Without it,
                            ' every snap would be taken for an overlap.
                            If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then


                                ' Enabled is set before and after the move; either way the piece
                                ' ends enabled and draggable.
                                triangle45_1.Enabled = True
                                triangle45_1.Top = triangle45_2.Top
                                triangle45_1.Left = triangle45_2.Left
                                triangle45_1.Enabled = True


                                Return
                            End If
                        End If
                    End If
                Next
            Next
        Next


        '********************************************************************************************************************************
        '********************************************************************************************************************************
        '********************************************************************************************************************************

        If trg1 = 1 Then

            ' A new calculseul window is created for each right-side snap and shown before its
            ' fields are filled. Row 1 holds the snapped neighbour pair, and rows 2 and 3 hold the
            ' second and third neighbour pairs.
            Dim calcul0 As New calculseul()
            calcul0.Show()

            ' operation picks the sign: 1 for "+", 2 for "-", 3 for "x", 4 for ":". With any other
            ' value no sign or operands are written to row 1.
            If operation = 1 Then
                calcul0.chiffre1.Text = chiffre2d
                calcul0.chiffre2.Text = chiffre1g
                calcul0.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" and ":" the larger value goes first. With chiffre2d = 5 and chiffre1g =
                ' 2, row 1 reads 5 - 2 rather than 2 - 5.
                If chiffre2d > chiffre1g Then
                    calcul0.chiffre1.Text = chiffre2d
                    calcul0.chiffre2.Text = chiffre1g
                Else
                    calcul0.chiffre1.Text = chiffre1g
                    calcul0.chiffre2.Text = chiffre2d
                End If
                calcul0.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. Randomize reseeds from the system timer, so the two factors of a product
                ' appear in random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul0.chiffre1.Text = chiffre2d
                    calcul0.chiffre2.Text = chiffre1g
                Else

                    calcul0.chiffre1.Text = chiffre1g
                    calcul0.chiffre2.Text = chiffre2d
                End If

                calcul0.signe1.Text = "x"


            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calcul0.chiffre1.Text = chiffre2d
                    calcul0.chiffre2.Text = chiffre1g
                Else
                    calcul0.chiffre1.Text = chiffre1g
                    calcul0.chiffre2.Text = chiffre2d
                End If

                calcul0.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the second neighbour was found. It pairs that neighbour's
            ' g value chiffre3g with the piece's own chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul0.chiffre3.Text = chiffre3g
                    calcul0.chiffre4.Text = chiffre1d
                    calcul0.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul0.chiffre3.Text = chiffre3g
                        calcul0.chiffre4.Text = chiffre1d
                    Else
                        calcul0.chiffre3.Text = chiffre1d
                        calcul0.chiffre4.Text = chiffre3g
                    End If
                    calcul0.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul0.chiffre3.Text = chiffre3g
                        calcul0.chiffre4.Text = chiffre1d
                    Else
                        calcul0.chiffre3.Text = chiffre1d
                        calcul0.chiffre4.Text = chiffre3g
                    End If

                    calcul0.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul0.chiffre3.Text = chiffre3g
                        calcul0.chiffre4.Text = chiffre1d
                    Else
                        calcul0.chiffre3.Text = chiffre1d
                        calcul0.chiffre4.Text = chiffre3g
                    End If
                    calcul0.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the third neighbour's h value chiffre4h with chiffre1b, following the
            ' same sign and ordering rules as row 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul0.chiffre5.Text = chiffre4h
                    calcul0.chiffre6.Text = chiffre1b
                    calcul0.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul0.chiffre5.Text = chiffre4h
                        calcul0.chiffre6.Text = chiffre1b
                    Else
                        calcul0.chiffre5.Text = chiffre1b
                        calcul0.chiffre6.Text = chiffre4h
                    End If
                    calcul0.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul0.chiffre5.Text = chiffre4h
                        calcul0.chiffre6.Text = chiffre1b
                    Else
                        calcul0.chiffre5.Text = chiffre1b
                        calcul0.chiffre6.Text = chiffre4h
                    End If

                    calcul0.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul0.chiffre5.Text = chiffre4h
                        calcul0.chiffre6.Text = chiffre1b
                    Else
                        calcul0.chiffre5.Text = chiffre1b
                        calcul0.chiffre6.Text = chiffre4h
                    End If
                    calcul0.signe3.Text = ":"
                End If
            End If

            ' A missing row shows "/" in its operands and result, and its result box is disabled
            ' so nothing can be typed there.
            If trd1 = 0 Then
                calcul0.chiffre3.Text = "/"
                calcul0.chiffre4.Text = "/"
                calcul0.resultat2.Text = "/"
                calcul0.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul0.chiffre5.Text = "/"
                calcul0.chiffre6.Text = "/"
                calcul0.resultat3.Text = "/"
                calcul0.resultat3.Enabled = False
            End If

            ' With neither extra row present the total box is disabled too, so only row 1 can be
            ' answered.
            If trd1 = 0 And trh1 = 0 Then
                calcul0.total.Text = "/"
                calcul0.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each used operand label gets nombrechiffre followed by "
            ' x". Rows 2 and 3 get it only when their neighbour was found.
            If chiffremultiple = 1 Then
                calcul0.m1.Text = nombrechiffre & " x"
                calcul0.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul0.m3.Text = nombrechiffre & " x"
                    calcul0.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul0.m5.Text = nombrechiffre & " x"
                    calcul0.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        '---------------------------------------------------RECHERCHE 1 piece à gauche-----------------------------------------------------
        If trg1 = 0 Then
            ' The left-side search runs only when the right-side search snapped nothing. The
            ' target spot is 30 pixels left of a placed candidate, within 10 pixels in both
            ' directions, and the candidate's g side is checked with only couleur 2 or 4 passing.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls          'démarrage de la boucle
                        If ctrl.Name = triangle Then       'Elément qui cherche
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with a candidate at Left 100, the target is Left 70. A
                                ' drop at Left 62 gives 62-70 = -8, which is accepted, and the
                                ' piece snaps to Left 70 at the candidate's Top.
                                If (triangle45_1.Top - ctrl.Top <= 10 And triangle45_1.Top - ctrl.Top >= -10) And (triangle45_1.Left - (ctrl.Left - 30) <= 10 And triangle45_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle45_1.Top = ctrl.Top
                                        triangle45_1.Left = ctrl.Left - 30
                                        triangle45_1.Enabled = False

                                        ' trg2 marks the left snap. gauche is also set to 1, a
                                        ' shared field this handler does not read.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For a left snap, the second neighbour sits exactly 30 pixels further left. Its d
            ' side accepts any couleur from 1 to 4 and gives chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls          'démarrage de la boucle
                            If ctrl2.Name = triangle2 Then       'Elément qui cherche
                                If Not ctrl2.Enabled Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle45_1.Left - 30) = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Return

                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If
            '----------------------------------------------------fin recherche 1 piece gauche-------------------------------------------------------------------------


            '---------------------------------------------------RECHERCHE 2 piece du haut-----------------------------------------------------
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls          'démarrage de la boucle
                            If ctrl3.Name = triangle3 Then       'Elément qui cherche
                                If Not ctrl3.Enabled Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If (triangle45_1.Top + 53) = ctrl3.Top And triangle45_1.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True

                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This repeats the overlap check from the right side, so any odd-suffixed placed piece
            ' at the exact new position returns the piece and ends the handler before the window.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls          'démarrage de la boucle
                        If ctrl4.Name = triangle4 Then       'Elément qui cherche
                            If Not ctrl4.Enabled Then

                                If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then

                                    triangle45_1.Enabled = True
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    triangle45_1.Enabled = True


                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The window rows for a left snap mirror the sides: row 1 pairs the neighbour's g
            ' value chiffre2g with chiffre1d, and row 2 pairs the further-left d value chiffre3d
            ' with chiffre1g.
            If trg2 = 1 Then

                Dim calcul0 As New calculseul()
                calcul0.Show()

                If operation = 1 Then
                    calcul0.chiffre1.Text = chiffre2g
                    calcul0.chiffre2.Text = chiffre1d
                    calcul0.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The same larger-first rule applies: chiffre2g = 3 with chiffre1d = 8
                    ' displays as 8 - 3.
                    If chiffre2g > chiffre1d Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g
                    End If
                    calcul0.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    ' This draws 1 or 2 again to choose the order of the factors for "x".
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g

                    End If
                    calcul0.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul0.chiffre1.Text = chiffre2g
                        calcul0.chiffre2.Text = chiffre1d
                    Else
                        calcul0.chiffre1.Text = chiffre1d
                        calcul0.chiffre2.Text = chiffre2g
                    End If
                    calcul0.signe1.Text = ":"
                End If

                ' Row 2 is filled only when trd2 is set, from chiffre3d and chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul0.chiffre3.Text = chiffre3d
                        calcul0.chiffre4.Text = chiffre1g
                        calcul0.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If

                        calcul0.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = ":"
                    End If
                End If


                ' Row 3 is filled when trh2 is set, pairing chiffre4h with chiffre1b exactly as
                ' for the right side.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul0.chiffre5.Text = chiffre4h
                        calcul0.chiffre6.Text = chiffre1b
                        calcul0.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If

                        calcul0.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = ":"
                    End If
                End If

                ' As before, a missing row becomes "/" and its result box is disabled; if both are
                ' missing, the total is disabled as well.
                If trd2 = 0 Then
                    calcul0.chiffre3.Text = "/"
                    calcul0.chiffre4.Text = "/"
                    calcul0.resultat2.Text = "/"
                    calcul0.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul0.chiffre5.Text = "/"
                    calcul0.chiffre6.Text = "/"
                    calcul0.resultat3.Text = "/"
                    calcul0.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul0.total.Text = "/"
                    calcul0.total.Enabled = False
                End If


                ' The nombrechiffre prefixes follow the same rule, with rows 2 and 3 depending on
                ' trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul0.m1.Text = nombrechiffre & " x"
                    calcul0.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul0.m3.Text = nombrechiffre & " x"
                        calcul0.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul0.m5.Text = nombrechiffre & " x"
                        calcul0.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '*********************************************************************************************************************************
        '*********************************************************************************************************************************
        ' tout à la recherche de triangle 45°bas
        If trg1 = 0 And trg2 = 0 Then
            ' The last search runs when neither side snapped. It looks for a placed candidate
            ' about 53 pixels below triangle45_1 and tests its h side with couleur 1 or 4.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls          'démarrage de la boucle
                        If ctrl.Name = triangle Then       'Elément qui cherche
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Example: with a candidate at Top 300, Left 100, a drop at Top
                                ' 255, Left 104 gives 255-300+53 = 8 and 4. Both are within 10, so
                                ' the piece snaps to Top 247, Left 100.
                                If (triangle45_1.Top - ctrl.Top + 53 <= 10 And triangle45_1.Top - ctrl.Top + 53 >= -10) And (triangle45_1.Left - ctrl.Left <= 10 And triangle45_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is placed exactly 53 pixels above the
                                        ' candidate, the same spacing the third-neighbour lookups
                                        ' test with Top + 53.
                                        triangle45_1.Top = ctrl.Top - 53
                                        triangle45_1.Left = ctrl.Left
                                        triangle45_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        Return
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' After this snap, the piece's side neighbours are looked up exactly 30 pixels to the
            ' left (d side, any couleur from 1 to 4, giving chiffre3d). Both the left and the
            ' right lookup set trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls          'démarrage de la boucle
                            If ctrl2.Name = triangle2 Then       'Elément qui cherche
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle45_1.Left - 30) = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This then looks up exactly 30 pixels to the right, on the g side, where only couleur
            ' 2 or 4 pass and the result goes to chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls          'démarrage de la boucle
                            If ctrl3.Name = triangle3 Then       'Elément qui cherche
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If (triangle45_1.Left + 30) = ctrl3.Left And triangle45_1.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check for the third search. Reaching it means neither side
            ' search snapped, so only a drop on an occupied spot below is sent back here.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls          'démarrage de la boucle
                        If ctrl4.Name = triangle4 Then       'Elément qui cherche
                            If Not ctrl4.Enabled Then

                                If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then


                                    triangle45_1.Enabled = True
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    triangle45_1.Enabled = True

                                    Return
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For a snap from above, row 1 pairs chiffre2h with chiffre1b. Row 2 is filled from
            ' chiffre3d and chiffre1g when trd3 is 1, and row 3 from chiffre4h and chiffre1b when
            ' trh3 is 1.
            If trg3 = 1 Then

                Dim calcul0 As New calculseul()
                calcul0.Show()


                If operation = 1 Then
                    calcul0.chiffre1.Text = chiffre2h
                    calcul0.chiffre2.Text = chiffre1b
                    calcul0.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger first again: chiffre2h = 2 with chiffre1b = 2 takes the Else branch
                    ' and shows 2 - 2.
                    If chiffre2h > chiffre1b Then
                        calcul0.chiffre1.Text = chiffre2h
                        calcul0.chiffre2.Text = chiffre1b
                    Else
                        calcul0.chiffre1.Text = chiffre1b
                        calcul0.chiffre2.Text = chiffre2h
                    End If
                    calcul0.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul0.chiffre1.Text = chiffre2h
                        calcul0.chiffre2.Text = chiffre1b
                    Else

                        calcul0.chiffre1.Text = chiffre1b
                        calcul0.chiffre2.Text = chiffre2h
                    End If

                    calcul0.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul0.chiffre1.Text = chiffre2h
                        calcul0.chiffre2.Text = chiffre1b
                    Else
                        calcul0.chiffre1.Text = chiffre1b
                        calcul0.chiffre2.Text = chiffre2h
                    End If
                    calcul0.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul0.chiffre3.Text = chiffre3d
                        calcul0.chiffre4.Text = chiffre1g
                        calcul0.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If

                        calcul0.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul0.chiffre3.Text = chiffre3d
                            calcul0.chiffre4.Text = chiffre1g
                        Else
                            calcul0.chiffre3.Text = chiffre1g
                            calcul0.chiffre4.Text = chiffre3d
                        End If
                        calcul0.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul0.chiffre5.Text = chiffre4h
                        calcul0.chiffre6.Text = chiffre1b
                        calcul0.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If

                        calcul0.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul0.chiffre5.Text = chiffre4h
                            calcul0.chiffre6.Text = chiffre1b
                        Else
                            calcul0.chiffre5.Text = chiffre1b
                            calcul0.chiffre6.Text = chiffre4h
                        End If
                        calcul0.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour show "/" and have their result boxes disabled, as in
                ' the other two searches.
                If trd3 = 0 Then
                    calcul0.chiffre3.Text = "/"
                    calcul0.chiffre4.Text = "/"
                    calcul0.resultat2.Text = "/"
                    calcul0.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul0.chiffre5.Text = "/"
                    calcul0.chiffre6.Text = "/"
                    calcul0.resultat3.Text = "/"
                    calcul0.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul0.total.Text = "/"
                    calcul0.total.Enabled = False
                End If


                ' The nombrechiffre prefixes depend on trd3 and trh3 for rows 2 and 3.
                If chiffremultiple = 1 Then
                    calcul0.m1.Text = nombrechiffre & " x"
                    calcul0.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul0.m3.Text = nombrechiffre & " x"
                        calcul0.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul0.m5.Text = nombrechiffre & " x"
                        calcul0.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        '*********************************************************************************************************************************
        '*********************************************************************************************************************************


        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The drop counter rises by one for each release that snapped in any of the three
            ' searches and passed the colour and overlap checks, since those checks return before
            ' reaching here. compteur shows the new total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A release that snapped nowhere also sends the piece to triangle45_2's position; Enabled
        ' is left unchanged here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_1.Top = triangle45_2.Top
            triangle45_1.Left = triangle45_2.Left

        End If

    End Sub


End Class
