' Handles the release of the draggable piece triangle47_3 on Panel1: a right release swaps it for
' triangle47_4, and any other release tries to attach it to an already placed even-numbered piece.
' The piece is tried first to the right of such a piece, then to its left, then above it, and each
' try snaps within a 10-pixel margin. After a snap it looks for further neighbours at exact
' offsets (30 pixels sideways, 53 pixels vertically) and reads their side values through
' couleur_triangle and chiffrage. It rejects wrong colours or overlaps by sending the piece back
' to triangle47_2's position. A successful attachment opens a calculseul form with one arithmetic
' row per matched side and increments the shared counter, using flags and values held outside this
' method.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection below ends with Exit Sub after moving the piece back to triangle47_2's
    ''' position, so each later step runs only when all earlier checks passed. A rejection also
    ''' skips the counter update at the end.
    ''' </summary>
    Private Sub triangle47_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_3.MouseUpEvent

        ' A right-button release swaps the visible control to triangle47_4. The fit checks below do
        ' not run.
        If e.button = 2 Then
            triangle47_3.Visible = False
            triangle47_4.Visible = True
            ' BringToFront raises triangle47_4 above any overlapping controls in Panel1's z-order,
            ' so it is the control that receives the next clicks.
            triangle47_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown, which ends the drag; a release with any other
        ' button except the right one still goes through the attachment checks.
        If e.button = 1 Then _mouseDown = False


        ' All nine flags are reset on each release because they live outside this method and
        ' decide which attempt runs and which form rows are filled; without the reset, values from
        ' the previous drop would pick the branches and rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's three side values. chiffre1g is paired with a neighbour's right (d) value,
        ' chiffre1d with a neighbour's left (g) value and chiffre1b with a neighbour's h value,
        ' each in the form row for that contact.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1b = 3

        'pour savoir si les triangle entrés sont accrochés 

        For a = 1 To 61
            ' First attempt: place this piece just to the right of a placed piece. Names are built
            ' as triangle<a>_<b> with a from 1 to 61 and b equal to 2, 4 or 6, so only
            ' even-numbered pieces act as anchors here.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each candidate name is compared against every control in Panel1, so a scan walks
                ' the whole panel 183 times; a name with no matching control is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled pieces are the placed ones. The anchor's Top must also be above
                        ' socle1.Top minus triangle1_1's height, which excludes pieces lying lower
                        ' than that line.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d". The suffix names the
                            ' anchor's side, and couleur is read right after as the colour of that
                            ' side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must be within 10 pixels on both axes of the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 200, Top 100 and a
                            ' drop at Left 235, Top 95 give differences 5 and -5, so the piece
                            ' snaps to Left 230, Top 100.
                            If triangle47_3.Top - (ctrl.Top) <= 10 And triangle47_3.Top - (ctrl.Top) >= -10 And triangle47_3.Left - (ctrl.Left + 30) <= 10 And triangle47_3.Left - (ctrl.Left + 30) >= -10 Then 'pour que calcul s'active dans une petite marge d'erreur après le bon triangle
                                ' Only colours 1 and 4 are accepted for an anchor's d side. Any
                                ' other colour inside the snap margin sends the piece back and
                                ' stops the whole handler, so neither the left nor the above
                                ' attempt is tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage takes its input from chiffre, set to the same side
                                    ' name. Its result is read from chiffred and kept as
                                    ' chiffre2d, the anchor's value for the first form row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top exactly and offsets Left by
                                    ' 30. This gives the neighbour scans below exact coordinates
                                    ' to compare with.
                                    triangle47_3.Top = ctrl.Top
                                    triangle47_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the test every
                                    ' scan in this method uses for placed pieces.
                                    triangle47_3.Enabled = False
                                    ' A set trg1 enables the two neighbour scans and the form
                                    ' below. It also keeps the left and above attempts from
                                    ' running.
                                    trg1 = 1
                                Else
                                    ' A refused colour moves the piece onto triangle47_2's
                                    ' position and ends the handler.
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' With the piece snapped, look for a placed even piece exactly 30 pixels to its right at
        ' the same Top. That piece's g side touches this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix selects the neighbour's left side for both the
                                ' colour lookup and the value lookup.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle47_3.Left + 30 = ctrl2.Left And triangle47_3.Top = ctrl2.Top Then
                                    ' Any colour from 1 to 4 is accepted for a g side. Other
                                    ' values send the piece back and re-enable it, so it does not
                                    ' stay marked as placed at the refused spot.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g and trd1 feed the second form row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        triangle47_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next
        End If

        ' Look for a placed even piece exactly 53 pixels below at the same Left; for example, a
        ' piece at Top 100 matches a neighbour at Top 153. Its h side accepts colours 2 and 4 and
        ' sets chiffre4h and trh1 for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The exact +53 offset is the vertical step between stacked
                                ' pieces, the same step the above attempt uses when it snaps.
                                If triangle47_3.Top + 53 = ctrl3.Top And triangle47_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        triangle47_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over odd-numbered pieces (_1, _3, _5). If a placed one sits at exactly
        ' this piece's coordinates, the piece is re-enabled and sent back. It runs whether or not
        ' trg1 was set.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle47_3 is itself an odd-numbered name and is disabled after a
                            ' snap, so excluding it by name keeps the piece from matching its own
                            ' position.
                            If triangle47_3.Top = ctrl4.Top And triangle47_3.Left = ctrl4.Left And ctrl4.Name <> "triangle47_3" Then
                                triangle47_3.Enabled = True
                                triangle47_3.Top = triangle47_2.Top
                                triangle47_3.Left = triangle47_2.Left

                                triangle47_3.Enabled = True


                                Exit Sub
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Only a successful right-side attachment opens a form. A new calculseul instance is
        ' created and shown on each such drop.
        If trg1 = 1 Then

            Dim calculseul As New calculseul
            calculseul.Show()

            ' Row 1 pairs the anchor's d value with this piece's g value. operation picks the
            ' sign: 1 add, 2 subtract, 3 multiply, 4 divide; any other value sets no text in row
            ' 1.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater operand, as compared by >, is written first.
                ' Example: chiffre2d 5 and chiffre1g 7 produce 7 - 5.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. This randomly chooses the order of the two factors. Randomize reseeds from
                ' the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also writes the greater operand first, so 7 and 2 give 7 : 2 whichever
                ' side each came from.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's g value with this piece's d value under the same sign and ordering rules
            ' as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Row 3, when a neighbour below was found, pairs its h value with this piece's bottom
            ' value chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b

                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled so it takes no answer.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            ' The same placeholder treatment applies to row 3 when no neighbour below was found.
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row exists. Example: with only a
            ' right neighbour, resultat3 is disabled and total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            'ici lieu pour les chiffres multiples
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
                ' followed by " x". Row 1 is always labelled; rows 2 and 3 only when their
                ' neighbour exists.
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when the right-side attempt did not snap: place the piece 30
        ' pixels to the left of a placed even anchor, reading the anchor's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200 and a drop at Left 172 give 172 -
                                ' 170 = 2, inside the margin, so the piece snaps to Left 170 at
                                ' the anchor's Top.
                                If triangle47_3.Top - (ctrl.Top) <= 10 And triangle47_3.Top - (ctrl.Top) >= -10 And triangle47_3.Left - (ctrl.Left - 30) <= 10 And triangle47_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colours 1 to 4 are accepted for the anchor's g side; any
                                    ' other colour within the margin sends the piece back and ends
                                    ' the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_3.Top = ctrl.Top
                                        triangle47_3.Left = ctrl.Left - 30
                                        triangle47_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a placed even piece exactly 30 pixels to the left at the same Top. Its d
            ' side accepts colours 1 and 4 and sets chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_3.Left - 30 = ctrl2.Left And triangle47_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour-below check is the same as in the first attempt, but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle47_3.Top + 53 = ctrl3.Top And triangle47_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The overlap check is repeated for the left placement, with the same self-exclusion
            ' by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_3.Top = ctrl4.Top And triangle47_3.Left = ctrl4.Left And ctrl4.Name <> "triangle47_3" Then
                                    triangle47_3.Enabled = True
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left

                                    triangle47_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' Form for a left attachment. Row 1 pairs the anchor's g value with chiffre1d, row 2
            ' pairs the left neighbour's d value with chiffre1g, and row 3 pairs the h value below
            ' with chiffre1b.
            If trg2 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in the first attempt, subtraction and division write the greater operand
                    ' first, and multiplication picks the order at random.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If


                ' Row 2 is written only when a left-hand neighbour set trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses chiffre4h from the below scan of this attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If


                ' The placeholders and disabled result boxes follow trd2 and trh2 for this
                ' attempt.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                'ici lieu pour les chiffres multiples
                If chiffremultiple = 1 Then
                    ' The multiple labels follow the same rule as in the first attempt.
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Third attempt, only when neither side attachment snapped: place the piece 53 pixels
        ' above a placed even anchor, reading its h side and accepting colours 2 and 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 200, Left 300 and a drop at Top 150,
                                ' Left 305 give 150 - 200 + 53 = 3 and 305 - 300 = 5, both within
                                ' 10. The piece snaps to Top 147 and Left 300.
                                If triangle47_3.Top - (ctrl.Top) + 53 <= 10 And triangle47_3.Top - (ctrl.Top) + 53 >= -10 And triangle47_3.Left - (ctrl.Left) <= 10 And triangle47_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle47_3.Top = ctrl.Top - 53
                                        triangle47_3.Left = ctrl.Left
                                        triangle47_3.Enabled = False
                                        ' trg3 alone enables the neighbour scans and the form of
                                        ' this attempt.
                                        trg3 = 1
                                    Else
                                        triangle47_3.Top = triangle47_2.Top
                                        triangle47_3.Left = triangle47_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next



            ' Look for a placed even piece exactly 30 pixels to the left at the same Top. Its d
            ' side accepts colours 1 and 4 and sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_3.Left - 30 = ctrl2.Left And triangle47_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The next scan tests a placed even piece exactly 30 pixels to the right at the same
            ' Top, accepting g colours 1 to 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle47_3.Left + 30 = ctrl3.Left And triangle47_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle47_3.Top = triangle47_2.Top
                                            triangle47_3.Left = triangle47_2.Left
                                            triangle47_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check is repeated for the placement above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_3.Top = ctrl4.Top And triangle47_3.Left = ctrl4.Left And ctrl4.Name <> "triangle47_3" Then
                                    triangle47_3.Enabled = True
                                    triangle47_3.Top = triangle47_2.Top
                                    triangle47_3.Left = triangle47_2.Left

                                    triangle47_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' Form for an attachment above an anchor. Row 1 pairs the anchor's h value with this
            ' piece's bottom value chiffre1b.
            If trg3 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The same ordering rules apply: the greater operand first for subtraction and
                    ' division, random order for multiplication.
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If


                ' Row 2 is filled from chiffre3d against chiffre1g when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b

                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If


                ' The placeholders for rows 2 and 3 follow trd3 and trh3 in this attempt.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                'ici lieu pour les chiffres multiples
                If chiffremultiple = 1 Then
                    ' The multiple labels follow the same rule for this attempt.
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'partie accès reussi
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter rises once per successful attachment, whichever attempt snapped, and is
            ' shown in compteur.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If



        ' A drop that matched no anchor within the margin goes back to triangle47_2's position.
        ' This handler did not disable it, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_3.Top = triangle47_2.Top
            triangle47_3.Left = triangle47_2.Left
        End If


    End Sub
End Class
