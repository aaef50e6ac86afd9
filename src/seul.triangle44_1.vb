' Handles the end of a drag on the triangle44_1 picture. A right click swaps it for triangle44_2;
' a left release tries to snap the piece next to a triangle already placed on Panel1. Placement is
' tried in three exclusive ways, in order: triangle44_1 to the right of a piece (trg1), to its
' left (trg2), or above it (trg3). Each way checks an edge colour through couleur_triangle and
' reads an edge number through chiffrage, then looks for further neighbours the piece also
' touches. A successful placement opens a calculseul form whose rows pair each touched edge number
' with this piece's own edge numbers under the chosen operation, and raises the piece counter;
' every failed check sends the piece back to triangle44_2's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Relies on shared form state. couleur1 and chiffre must be assigned before couleur_triangle
    ''' and chiffrage are called, and couleur, chiffred, chiffreg and chiffreh are read right after
    ''' those calls, so that order must be kept. Every rejection leaves through Exit Sub after
    ''' moving triangle44_1 onto triangle44_2's coordinates.
    ''' </summary>
    Private Sub triangle44_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_1.MouseUpEvent

        ' In this ActiveX mouse event, 1 is the left button and 2 the right. A right click swaps the
        ' visible control to triangle44_2, and the placement checks below do not run.
        If e.button = 2 Then
            ' Hiding this control and raising triangle44_2 is the whole right-click action: no
            ' flag, counter or position changes, so this piece keeps the coordinates it was
            ' dropped at.
            triangle44_1.Visible = False
            triangle44_2.Visible = True
            triangle44_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A button value other than 1 or 2 skips this line
        ' but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, for each placement way (1 right of a piece, 2 left of it, 3 above
        ' it), whether the first contact (g), a side neighbour (d) and a neighbour below (h) were
        ' found. They are reset on every release so an earlier drop cannot carry over into this
        ' one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Numbers carried by this piece's own edges: left (g) 2, right (d) 3 and bottom (b) 6.
        ' They are the operands paired with the neighbours' numbers in the calculseul rows.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 6

        ' Scans every name triangleA_B with A from 1 to 61 and B in 2, 4, 6, the even-suffixed
        ' pieces that this first-contact search looks at. Each name costs a full pass over
        ' Panel1.Controls, so the scan makes 183 passes, and it does not stop at the first match.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A piece counts as placed only when Enabled is False; this handler
                        ' disables triangle44_1 itself once it snaps. The piece must also lie
                        ' higher than socle1.Top minus one triangle height, which leaves out
                        ' pieces still resting on or near socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            'positionner le triangle dans les cases panel& chiffrer

                            ' quelle couleur

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 was built from the name just above. Mid from character 9
                            ' skips the eight letters of "triangle", so triangle12_4 yields
                            ' coul12_4d. couleur_triangle then runs, and the test below reads
                            ' couleur for that right (d) edge.
                            couleur_triangle()

                            ' comparer les couleurs et 
                            If (triangle44_1.Top - ctrl.Top <= 10) And (triangle44_1.Top - ctrl.Top >= -10) And (triangle44_1.Left - (ctrl.Left + 30) <= 10) And (triangle44_1.Left - (ctrl.Left + 30) >= -10) = True Then

                                ' Reached when triangle44_1 lies within 10 px, both ways, of the
                                ' slot right of ctrl at ctrl.Left + 30 and ctrl.Top. Example: ctrl
                                ' at Left 200, Top 100 and the piece dropped at Left 236, Top 95
                                ' gives differences 6 and -5, inside the window, so the piece
                                ' snaps to 230, 100. Colour values 1 to 4 accept; any other value
                                ' rejects the drop at once.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffrage receives the same coulA_Bd name through chiffre
                                    ' and leaves the edge number in chiffred, which is kept as
                                    ' chiffre2d for the first calculseul row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle44_1.Top = ctrl.Top
                                    triangle44_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so later scans treat
                                    ' it like any other disabled triangle; the rejection paths
                                    ' further down set Enabled back to True.
                                    triangle44_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the piece jumps back onto triangle44_2's
                                    ' coordinates and nothing else is checked, so no calculation
                                    ' form opens and the counter stays unchanged.
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' With the piece snapped, looks for a second placed even triangle touching its right side:
        ' exactly 30 px further right at the same Top. Unlike the 10 px window of the first
        ' contact, this match must be exact.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle44_1.Left + 30) = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then
                                    ' The neighbour's left (g) edge is read here and must give
                                    ' colour 2 or 4. Any other value undoes the whole placement by
                                    ' re-enabling the piece and sending it back, even though the
                                    ' first contact was accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculseul row, paired with
                                        ' this piece's right number chiffre1d (3).
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        triangle44_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Third contact: a placed even triangle whose Top is exactly 53 px
                                ' lower at the same Left, read on its h edge. Colour 1 or 4
                                ' accepts and stores the number in chiffre4h for the third row,
                                ' paired with chiffre1b (6); any other colour undoes the
                                ' placement.
                                If (triangle44_1.Top + 53) = ctrl3.Top And triangle44_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        triangle44_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Overlap check over the odd-suffixed pieces (B in 1, 3, 5), the same suffix family as
        ' triangle44_1. If a placed one sits at exactly the snapped position, the slot is taken
        ' and the drop is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The Name test stops triangle44_1, which is now disabled at this very
                            ' spot, from matching itself.
                            If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then
                                triangle44_1.Enabled = True
                                triangle44_1.Top = triangle44_2.Top
                                triangle44_1.Left = triangle44_2.Left
                                triangle44_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Opens a new calculseul window for this placement, starts Timer2 and writes "1" to
        ' valide; the rows are then filled from the numbers gathered above.
        If trg1 = 1 Then


            Dim calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the touched piece's right number chiffre2d with this piece's left number
            ' chiffre1g. For subtraction the operand that compares greater goes first, so
            ' chiffre2d 1 against 2 shows 2 - 1. For addition the order is fixed.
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

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2. That picks at random which operand of the product is shown first; Randomize
                ' reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the operand that compares greater first, so with positive
                ' numbers the quotient is at least 1.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"

            End If

            ' Row 2 follows the same operation rules with chiffre3g against chiffre1d and is
            ' filled only when a right-hand neighbour was found.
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
                    mul = Int((2 * Rnd()) + 1)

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
                ' Row 3 uses chiffre4h from the piece below against this piece's bottom number
                ' chiffre1b (6), again only when that neighbour was found.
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
                    mul = Int((2 * Rnd()) + 1)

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

            ' A missing neighbour turns its row into slashes and disables its result box, so only
            ' rows with real operands can be answered.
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
            ' The total box stays usable only when at least one of rows 2 and 3 exists.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets nombrechiffre followed by " x"
            ' as its label; labels of blanked rows are left untouched.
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
        'triangle 2
        If trg1 = 0 Then ' cad la zone de calcul est vide..

            ' Second way, tried only when the first found no contact: triangle44_1 goes to the
            ' left of a placed even triangle at ctrl.Left - 30, touching that piece's left (g)
            ' edge. Example: ctrl at Left 200, Top 100 and the piece at Left 165, Top 104 gives -5
            ' and 4, so it snaps to 170, 100.
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same filter as in the first way: only disabled pieces lying higher
                            ' than one triangle height above socle1 are considered.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'positionner le triangle dans les cases panel& chiffrer
                                ' quelle couleur

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle44_1.Top - ctrl.Top <= 10) And (triangle44_1.Top - ctrl.Top >= -10) And (triangle44_1.Left - (ctrl.Left - 30) <= 10) And (triangle44_1.Left - (ctrl.Left - 30) >= -10) = True Then
                                    ' Only colour 2 or 4 is accepted on a g edge, as in the
                                    ' right-neighbour check of the first way. A match stores
                                    ' chiffre2g, snaps and disables the piece, and sets gauche to
                                    ' 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_1.Top = ctrl.Top
                                        triangle44_1.Left = ctrl.Left - 30
                                        triangle44_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Looks for a placed even triangle exactly 30 px to the left,
                                    ' whose right (d) edge meets this piece's left edge. Any
                                    ' colour 1 to 4 passes, and the number lands in chiffre3d for
                                    ' row 2.
                                    If (triangle44_1.Left - 30) = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Same below-neighbour test as in the first way, 53 px down at
                                    ' the same Left, filling chiffre4h and trh2.
                                    If (triangle44_1.Top + 53) = ctrl3.Top And triangle44_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap test against the odd-suffixed pieces, now for the position chosen by
            ' the second way.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then
                                    triangle44_1.Enabled = True
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    triangle44_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then

                Dim calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Row 1 now pairs the touched piece's left number chiffre2g with this piece's
                ' right number chiffre1d (3), because the contact lies on the right side of
                ' triangle44_1.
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
                    mul = Int((2 * Rnd()) + 1)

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

                ' Row 2 uses chiffre3d from the left-hand neighbour against this piece's left
                ' number chiffre1g (2).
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
                        mul = Int((2 * Rnd()) + 1)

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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Rows and total are blanked by the same rules as in the first way, keyed on trd2
                ' and trh2.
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

                'triangle 3
            End If

        End If

        ' Third way, only when neither side contact was made: triangle44_1 goes directly above a
        ' placed even triangle, 53 px higher at the same Left, meeting its top (h) edge. Example:
        ' ctrl.Top 300 and the piece dropped at Top 250 gives 250 - 300 + 53 = 3, inside the 10 px
        ' window, so the piece snaps to Top 247.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                'positionner le triangle dans les cases panel& chiffrer
                                ' quelle couleur

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle44_1.Top - ctrl.Top + 53 <= 10) And (triangle44_1.Top - ctrl.Top + 53 >= -10) And (triangle44_1.Left - ctrl.Left <= 10) And (triangle44_1.Left - ctrl.Left >= -10) = True Then
                                    ' An h edge accepts colour 1 or 4, matching the
                                    ' below-neighbour checks of the other two ways. The number
                                    ' becomes chiffre2h and is paired in row 1 with this piece's
                                    ' bottom number chiffre1b (6).
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Setting Top to ctrl.Top - 53 puts this piece's bottom
                                        ' edge against the top of ctrl; the piece is then disabled
                                        ' as placed.
                                        triangle44_1.Top = ctrl.Top - 53
                                        triangle44_1.Left = ctrl.Left
                                        triangle44_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Side neighbour exactly 30 px to the left at the same Top,
                                    ' read on its d edge. Any colour 1 to 4 passes and stores
                                    ' chiffre3d with trd3.
                                    If (triangle44_1.Left - 30) = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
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
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Side neighbour exactly 30 px to the right at the same Top,
                                    ' read on its g edge with colour 2 or 4. Acceptance stores
                                    ' chiffre3g and sets trd3; other colours undo the placement.
                                    If (triangle44_1.Left + 30) = ctrl3.Left And triangle44_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Overlap test for the position chosen by the third way, with the same self-exclusion
            ' by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then
                                    triangle44_1.Enabled = True
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    triangle44_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                Dim calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Row 1 pairs chiffre2h from the piece below with chiffre1b, using the same
                ' ordering rules as the other ways.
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
                    mul = Int((2 * Rnd()) + 1)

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

                ' Row 2 is filled when trd3 is 1, from chiffre3d against chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Row 3 is filled only when trh3 is 1; otherwise the checks below blank it.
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
                        mul = Int((2 * Rnd()) + 1)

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

        ' Any of the three ways succeeding counts one more placed piece. compteurtriangle is
        ' shared form state, and its new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that touched no placed piece also returns to triangle44_2's position, so an
        ' unmatched piece never stays where it was released.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_1.Top = triangle44_2.Top
            triangle44_1.Left = triangle44_2.Left
        End If

    End Sub


End Class
