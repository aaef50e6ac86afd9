' Places the triangle36_6 piece against triangles already placed in Panel1 when a mouse button is
' released, then opens a calculseul form of arithmetic exercises built from the numbers on the
' touching edges. Three placement groups are tried in order, each anchored at a different neighbor
' position, and a later group runs only when no earlier group snapped the piece. Each group finds
' an anchor, looks for up to two more neighbors, checks that no placed even-suffix triangle
' already sits on the same spot, and fills one to three rows of the new form. Shared fields carry
' the flags, colors and numbers between these steps and the helpers couleur_triangle and
' chiffrage.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle36_6. A right click swaps the piece for
    ''' triangle36_1; any other release tries to fix the piece on the board. Whenever a placement is
    ''' refused, the piece is moved to the Top and Left of triangle36_1, which acts as its home
    ''' position, and the handler exits early without opening a form or raising the counter.
    ''' </summary>
    Private Sub triangle36_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_6.MouseUpEvent


        ' The swap to triangle36_1 exits, so the snap logic below does not run.
        If e.button = vbRightButton Then
            triangle36_6.Visible = False
            triangle36_1.Visible = True
            ' BringToFront puts the swapped-in piece above the other controls of the panel, so it
            ' is not drawn behind placed triangles.
            triangle36_1.BringToFront()
            Exit Sub

        End If


        If e.button = vbLeftButton Then
            ' Only a left release clears _mouseDown; a release with another button leaves it as it
            ' was, yet the placement logic below still runs for that release.
            _mouseDown = False

        End If


        ' The nine flags record, per group, whether the anchor was found (trg) and whether a
        ' second and a third neighbor were found (trd, trh). They are shared fields and the code
        ' below only ever sets them to 1, so they must be reset to 0 on each release or a previous
        ' drop would leak into this one.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' Fixed numbers on this piece's three edges. chiffre1g is always paired with the neighbor
        ' found 30 pixels to the left, chiffre1d with the one 30 pixels to the right, and
        ' chiffre1h with the one 53 pixels above, whichever group found them.
        chiffre1g = 3 : chiffre1d = 6 : chiffre1h = 6


        ' Group 1 anchors the piece to a placed triangle on its left. The names triangle1_1 to
        ' triangle61_5 with the odd suffixes 1, 3 and 5 give 183 candidates, and for each name
        ' every control in Panel1 is scanned for a match, so this search makes 183 passes over the
        ' panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed. A drop is considered only when
                        ' the piece's Top is less than socle1.Top minus the height of triangle1_1,
                        ' so a piece released lower than that line never snaps in any group.
                        If ctrl.Enabled = False And triangle36_6.Top < (socle1.Top - triangle1_1.Height) Then


                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the index part: "triangle12_3" gives "12_3" and so "coul12_3d".
                            ' couleur1 is set before couleur_triangle is called, and couleur is
                            ' read after it, here ahead of the position test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Tolerance window of 10 pixels each way around the spot 30 pixels
                            ' right of the candidate. Example: candidate at Left 100, Top 200; a
                            ' piece dropped at Left 137, Top 195 gives differences of 7 and -5,
                            ' both within range, so it snaps to Left 130, Top 200.
                            If (triangle36_6.Top - ctrl.Top <= 10 And triangle36_6.Top - ctrl.Top >= -10 And triangle36_6.Left - (ctrl.Left + 30) <= 10 And triangle36_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' The candidate's "d" edge accepts a partner only when couleur is
                                ' 1 or 4. The same scheme uses 2 or 4 for "g" edges and 3 or 4 for
                                ' "b" edges, so a value of 4 matches any edge.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is set before chiffrage is called and chiffred is
                                    ' read after it; the value is copied at once into chiffre2d,
                                    ' the first operand of row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Aligns the piece exactly 30 pixels right of the anchor at
                                    ' the same Top. The neighbor and overlap tests below use exact
                                    ' equality against these snapped coordinates, so they depend
                                    ' on this alignment.
                                    triangle36_6.Top = ctrl.Top
                                    triangle36_6.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, which is how every scan
                                    ' here tells placed triangles from free ones. It also turns
                                    ' triangle36_6 itself into a disabled even-suffix control,
                                    ' hence the name exclusion in the overlap check.
                                    triangle36_6.Enabled = False


                                    trg1 = 1

                                Else
                                    ' A wrong edge color sends the piece home and exits at once,
                                    ' so groups 2 and 3 are never tried for this drop and the
                                    ' counter is not raised.
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    Exit Sub


                                End If

                            Else

                            End If
                        End If

                    End If


                Next
            Next

        Next

        If trg1 = 1 Then

            ' Second neighbor for group 1: a placed triangle exactly 30 pixels to the right at the
            ' same Top. No tolerance applies here, only those exact coordinates count.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' With the piece snapped to Left 130, Top 200 this needs a placed
                                ' triangle at Left 160, Top 200. Its "g" edge must have couleur 2
                                ' or 4.
                                If triangle36_6.Left + 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Saved for row two of the form, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg


                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so this
                                        ' refusal re-enables it before sending it home; otherwise
                                        ' it would stay marked as placed at its home spot.
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        triangle36_6.Enabled = True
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

            ' Third neighbor for group 1: a placed triangle directly above, with a Top 53 pixels
            ' less than the piece's and an equal Left. Example: a piece snapped to Top 200 needs
            ' ctrl3.Top of 147.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The "b" edge of the triangle above must have couleur 3 or 4 for
                                ' this neighbor to count.
                                If triangle36_6.Top - 53 = ctrl3.Top And triangle36_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Saved for row three of the form, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb


                                        trh1 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        triangle36_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next

                Next


            Next


        End If

        ' Overlap check over the even suffixes 2, 4 and 6: if a placed one already has exactly the
        ' piece's Top and Left, the spot is taken, so the piece is re-enabled and sent home. The
        ' name test skips triangle36_6, which the snap just disabled at that very position. This
        ' check also runs when no anchor was found.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then

                                triangle36_6.Enabled = True

                                triangle36_6.Top = triangle36_1.Top
                                triangle36_6.Left = triangle36_1.Left
                                triangle36_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With an anchor found, a new calculseul form is shown, Timer2 is started and valide.Text
        ' is set to "1" before the form's fields are filled. Row one always holds the anchor pair.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True

            valide.Text = "1"

            ' operation selects the sign written to signe1: 1 gives "+", 2 "-", 3 "x", 4 ":". Any
            ' other value leaves row one's operands and sign as the new form created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first, so the subtraction never has a negative result:
                ' chiffre2d = 2 and chiffre1g = 3 give "3 - 2". Equal values take the Else branch,
                ' which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. The draw only decides which operand is shown first;
                ' Randomize reseeds from the system timer before each draw.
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
                ' Division follows the same larger-first rule as subtraction: 6 and 3 give "6 :
                ' 3".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row two (chiffre3, chiffre4, signe2) is filled only when the second neighbor was
            ' found. It pairs that neighbor's number with chiffre1d and applies the same ordering
            ' rule for each operation.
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

            ' Row three (chiffre5, chiffre6, signe3) pairs the number from the triangle above with
            ' chiffre1h, with the same ordering rules.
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

            ' A row with no neighbor shows "/" in both operands and in its result, and the result
            ' box is disabled so no answer can be typed there.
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


            ' With neither extra row, only row one remains, so the total box is also marked "/"
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of every filled row gets a label made of
            ' nombrechiffre followed by " x". Rows without a neighbor keep the labels the form
            ' created.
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

        '                   bouton groupe 2

        If trg1 = 0 Then

            ' Group 2 is tried only when group 1 found no anchor. It anchors the piece to a placed
            ' triangle on its right: the target spot is 30 pixels left of the candidate, and the
            ' candidate's "g" edge must have couleur 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle36_6.Top < (socle1.Top - triangle1_1.Height) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, now centered on Left - 30. Example:
                                ' candidate at Left 100, Top 200; a drop at Left 64, Top 206 gives
                                ' -6 and 6, so the piece snaps to Left 70, Top 200.
                                If (triangle36_6.Top - ctrl.Top <= 10 And triangle36_6.Top - ctrl.Top >= -10 And triangle36_6.Left - (ctrl.Left - 30) <= 10 And triangle36_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The right-hand anchor's number becomes row one's first
                                        ' operand, paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle36_6.Top = ctrl.Top
                                        triangle36_6.Left = ctrl.Left - 30

                                        triangle36_6.Enabled = False


                                        trg2 = 1
                                        ' gauche is set only in this group, and this handler never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        ' A color mismatch exits here as well. trg2 is still 0 at
                                        ' that point, but group 3 is never reached because the
                                        ' handler has already returned.
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        Exit Sub


                                    End If

                                Else

                                End If
                            End If

                        End If


                    Next
                Next

            Next

            If trg2 = 1 Then

                ' The second neighbor for group 2 is on the left: ctrl2.Left must equal the
                ' piece's Left - 30 at the same Top, and its "d" edge needs couleur 1 or 4. Its
                ' number goes into chiffre3d for row two, paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle36_6.Left - 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd2 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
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

                ' The test for a triangle above is the same as in group 1 and writes the same
                ' chiffre4b for row three.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle36_6.Top - 53 = ctrl3.Top And triangle36_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb


                                            trh2 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next


                Next


            End If

            ' The overlap check is repeated because the piece may now sit on the new spot this
            ' group snapped it to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then

                                    triangle36_6.Enabled = True

                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    triangle36_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Builds the form as in group 1. Row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction: chiffre2g = 8 and chiffre1d = 6 give "8 - 6",
                    ' and 4 with 6 gives "6 - 4".
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' The same coin flip as in group 1 decides which multiplication operand is
                    ' shown first.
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

                ' Absent rows are marked "/" and disabled as in group 1, this time based on trd2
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

                ' The operand labels follow the same rule as in group 1, using group 2's flags.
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

            '                   bouton groupe 3

        End If
        ' Group 3 runs only when neither group 1 nor group 2 anchored the piece. It anchors the
        ' piece below a placed triangle: the target spot is 53 pixels under the candidate at the
        ' same Left, and the candidate's "b" edge must have couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle36_6.Top < (socle1.Top - triangle1_1.Height) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Both differences must lie within ±10: Top - ctrl.Top - 53 and
                                ' Left - ctrl.Left. Example: candidate at Left 100, Top 147; a
                                ' drop at Left 108, Top 195 gives -5 and 8, so the piece snaps to
                                ' Left 100, Top 200.
                                If (triangle36_6.Top - ctrl.Top - 53 <= 10 And triangle36_6.Top - ctrl.Top - 53 >= -10 And triangle36_6.Left - ctrl.Left <= 10 And triangle36_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor above supplies row one's number, paired with
                                        ' chiffre1h.
                                        chiffre2b = chiffreb

                                        triangle36_6.Top = ctrl.Top + 53
                                        triangle36_6.Left = ctrl.Left

                                        ' Marks the piece as placed, which the overlap check below
                                        ' relies on, as in the other groups.
                                        triangle36_6.Enabled = False


                                        trg3 = 1

                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        Exit Sub


                                    End If

                                Else

                                End If
                            End If

                        End If


                    Next
                Next

            Next

            If trg3 = 1 Then

                ' In group 3 the second neighbor is on the left (Left - 30, same Top). Its "d"
                ' edge needs couleur 1 or 4, and its number is stored in chiffre3d for pairing
                ' with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle36_6.Left - 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd3 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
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

                ' The third neighbor is on the right rather than above, because the anchor already
                ' holds the upper side. It must be at Left + 30 and the same Top, with a "g" edge
                ' of couleur 2 or 4, and its number is stored in chiffre4g for pairing with
                ' chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle36_6.Left + 30 = ctrl3.Left And triangle36_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg


                                            trh3 = 1

                                        Else

                                            ' A color mismatch re-enables the snapped piece, sends
                                            ' it home and exits.
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next

                    Next


                Next


            End If

            ' The overlap check runs against the spot under the anchor, with the same rule and the
            ' same self-exclusion.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then

                                    triangle36_6.Enabled = True

                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    triangle36_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row one pairs chiffre2b with chiffre1h, row two pairs chiffre3d with chiffre1g, and
            ' row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction: chiffre2b = 9 and chiffre1h = 6 give "9 - 6".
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

                ' Rows without a neighbor are marked "/" and disabled, based on trd3 and trh3.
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

                ' The operand labels follow the same rule, limited to rows group 3 actually
                ' filled.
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


        ' No group snapped the piece, so it returns home. This also covers a drop below the line
        ' set by socle1, since no group can snap the piece there.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_6.Top = triangle36_1.Top
            triangle36_6.Left = triangle36_1.Left
        End If

        ' Each successful placement adds one to compteurtriangle and shows it in compteur; refused
        ' drops exit earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub


End Class
