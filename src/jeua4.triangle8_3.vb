' Handles the release of the draggable triangle8_3 piece on Panel1. It tries to snap the piece
' beside an already placed piece, checks any other placed pieces it then touches, and opens a
' calculseul form that lists one sum per touching edge pair. Three placement attempts run in
' priority order: to the right of a placed piece, then to its left, then above it. Each attempt
' records its results in the shared trg/trd/trh flags and in the chiffre fields, which the
' matching form-filling block then reads. A colour mismatch or an occupied slot sends the piece
' back to triangle8_2's position and stops the handler before any form opens or the counter
' changes.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each attempt follows the same order: find an anchor within 10 px, snap to it, test the
    ''' neighbours, test whether the slot is occupied, then fill a form. Because every rejection is
    ''' an Exit Sub, a later step runs only when every earlier test in that attempt has passed.
    ''' Changing the order would let a form open for a position that is then undone.
    ''' </summary>
    Private Sub triangle8_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_3.MouseUpEvent


        ' A right click hides this piece and shows triangle8_4 in its place, on top. The placement
        ' code below does not run for triangle8_3.
        If e.button = vbRightButton Then

            triangle8_3.Visible = False
            triangle8_4.Visible = True
            triangle8_4.BringToFront()
            Exit Sub

        End If
        ' Only a left-button release clears _mouseDown. A release with any other button, apart
        ' from the right button handled above, leaves _mouseDown unchanged but still runs all the
        ' placement logic below.
        If e.button = vbLeftButton Then

            _mouseDown = False

        End If

        ' These flags are shared fields, not locals, so they must be cleared on every call. trg1,
        ' trg2 and trg3 record which attempt snapped the piece. trd and trh record whether a
        ' second or third neighbour matched. Every later block decides what to do by reading them,
        ' and stale values from a previous drop would open forms or fill rows for edges that do
        ' not touch.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the values on this piece's own edges. Each form pairs chiffre1g with a
        ' neighbour on the left side, chiffre1d with one on the right side, and chiffre1b with one
        ' at the bottom. With these values a left-side pair shows 7, a right-side pair shows 1 and
        ' a bottom pair shows 2.
        chiffre1g = 7 : chiffre1d = 1 : chiffre1b = 2

        ' First attempt: the piece goes to the right of an anchor. Candidate names are
        ' triangleA_B, with A from 1 to 61 and B only even (2, 4, 6). Each name is looked up by
        ' walking the whole Panel1.Controls collection, and a name that matches no control is
        ' skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled pieces can serve as anchors, because disabling is how a
                        ' piece is marked as placed (this piece does the same below). Their Top
                        ' must also lie more than one triangle1_1 height above socle1's Top. The
                        ' neighbour scans further down do not apply this height filter.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 removes the eight-letter prefix "triangle". For
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d", which names the anchor's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" ' on déterminer la couleur du triangle de gauche

                            ' couleur_triangle is called only after couleur1 has been set, and
                            ' couleur is read straight afterwards. The same set-then-call order is
                            ' repeated before every colour test in this handler.
                            couleur_triangle()


                            ' This is a tolerance window of ±10 px around the spot 30 px to the
                            ' right of the anchor. Example: anchor at Left 200, Top 100, and piece
                            ' dropped at Left 236, Top 95. Then 236 − 230 = 6 and 95 − 100 = −5,
                            ' both within ±10, so the piece snaps to Left 230, Top 100.
                            If triangle8_3.Top - ctrl.Top <= 10 And triangle8_3.Top - ctrl.Top >= -10 And triangle8_3.Left - (ctrl.Left + 30) <= 10 And triangle8_3.Left - (ctrl.Left + 30) >= -10 Then


                                ' On this edge, colour 1 or 4 is accepted. Colour 4 is also
                                ' accepted by the g test (2 or 4) and the h test (3 or 4), so a
                                ' colour-4 edge passes on any side.
                                If couleur = 1 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"


                                    ' chiffrage works from the edge name in chiffre. Its result
                                    ' chiffred is copied into chiffre2d at once, because later
                                    ' steps set chiffre again and call chiffrage for other edges.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' scans below use exact equality (Left ± 30, Top + 53) with no
                                    ' tolerance.
                                    triangle8_3.Top = ctrl.Top
                                    triangle8_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The scan does not
                                    ' stop after a snap, so any later anchor within 10 px of the
                                    ' new position is also tested, and a wrong colour there still
                                    ' rejects the drop.
                                    triangle8_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch, the piece returns to triangle8_2's
                                    ' position and the handler ends. No form opens and the counter
                                    ' is unchanged.
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Once snapped, the piece looks for a placed piece touching its right side. This uses an
        ' exact match with no tolerance and no height filter. The test reads that piece's g edge.
        If trg1 = 1 Then
            ' pour droite bas
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" ' on déterminer la couleur du triangle de gauche

                                couleur_triangle()


                                ' Example: snapped at Left 230, Top 100. A placed piece at Left
                                ' 260, Top 100 is a right neighbour.
                                If triangle8_3.Left + 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then


                                    ' A right neighbour's g edge passes with colour 2 or 4. Its
                                    ' value goes into chiffre3g, which the form pairs with this
                                    ' piece's right edge value chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Any wrong-coloured right neighbour rejects the whole
                                        ' drop, even though the anchor matched. Enabled is set
                                        ' back to True here because the snap disabled the piece.
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        triangle8_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next

            Next
        End If


        ' This checks the spot directly below, 53 px lower with the same Left, and tests that
        ' piece's h edge with colour 3 or 4. Its value goes into chiffre4h, which the form pairs
        ' with this piece's bottom value chiffre1b.
        If trg1 = 1 Then
            'pour bas
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' Example: snapped at Top 100, Left 230. A placed piece at Top
                                ' 153, Left 230 is the one below.
                                If triangle8_3.Top + 53 = ctrl3.Top And triangle8_3.Left = ctrl3.Left Then



                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh


                                        trh1 = 1

                                    Else

                                        ' A wrong-coloured piece below also cancels the placement
                                        ' and returns the piece to triangle8_2's spot in an
                                        ' enabled state.
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        triangle8_3.Enabled = True

                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next
                Next

            Next
        End If


        ' ces trois étapes traites la proposition des cases adjacentes pour la première fois en lever d'écart


        For h = 1 To 61
            ' This is the occupancy check. It scans the odd-numbered names (1, 3, 5) for a
            ' disabled piece at exactly this position. The name test excludes triangle8_3 itself,
            ' since it falls in this odd range and, once disabled by the snap, would otherwise
            ' always match itself. The check runs even when the anchor scan found nothing.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.Name <> "triangle8_3" Then
                                ' Enabled is set to True here and again three lines further down.
                                ' Either assignment re-enables the piece after the snap disabled
                                ' it.
                                triangle8_3.Enabled = True
                                triangle8_3.Top = triangle8_2.Top
                                triangle8_3.Left = triangle8_2.Left
                                triangle8_3.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next

            Next
        Next


        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each accepted drop. Its fields are
            ' filled after Show, so the form is already visible while the text is written.
            Dim secondegauche As New calculseul
            secondegauche.Show()


            ' operation selects the sign for every row: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            ' Row 1 always pairs the anchor's value with this piece's matching edge value.
            If operation = 1 Then
                secondegauche.chiffre1.Text = chiffre2d
                secondegauche.chiffre2.Text = chiffre1g
                secondegauche.signe1.text = "+"

            ElseIf operation = 2 Then

                ' For subtraction, the larger value goes first. Example: chiffre2d 3 and chiffre1g
                ' 7 fail this test, so the row shows 7 − 3. When the two values are equal, the
                ' Else branch runs, which gives the same display.
                If chiffre2d > chiffre1g Then
                    secondegauche.chiffre1.Text = chiffre2d
                    secondegauche.chiffre2.Text = chiffre1g

                Else
                    secondegauche.chiffre1.Text = chiffre1g ' il réponds ici.
                    secondegauche.chiffre2.Text = chiffre2d
                End If
                secondegauche.signe1.text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. This picks at
                ' random which operand is shown first in the multiplication.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    secondegauche.chiffre1.Text = chiffre2d
                    secondegauche.chiffre2.Text = chiffre1g
                Else
                    secondegauche.chiffre1.Text = chiffre1g ' il réponds ici.
                    secondegauche.chiffre2.Text = chiffre2d
                End If
                secondegauche.signe1.text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same rule as subtraction, with the larger value first.
                ' Example: 2 and 6 give 6 : 2.
                If chiffre2d > chiffre1g Then
                    secondegauche.chiffre1.Text = chiffre2d
                    secondegauche.chiffre2.Text = chiffre1g

                Else
                    secondegauche.chiffre1.Text = chiffre1g ' il réponds ici.
                    secondegauche.chiffre2.Text = chiffre2d
                End If
                secondegauche.signe1.text = ":"
            End If




            ' Row 2 is filled only when the right neighbour matched. It pairs that neighbour's g
            ' value with this piece's d value, using the same per-operation ordering as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    secondegauche.chiffre3.Text = chiffre3g
                    secondegauche.chiffre4.Text = chiffre1d
                    secondegauche.signe2.text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        secondegauche.chiffre3.Text = chiffre3g
                        secondegauche.chiffre4.Text = chiffre1d

                    Else
                        secondegauche.chiffre3.Text = chiffre1d ' il réponds ici.
                        secondegauche.chiffre4.Text = chiffre3g
                    End If
                    secondegauche.signe2.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        secondegauche.chiffre3.Text = chiffre3g
                        secondegauche.chiffre4.Text = chiffre1d
                    Else
                        secondegauche.chiffre3.Text = chiffre1d ' il réponds ici.
                        secondegauche.chiffre4.Text = chiffre3g
                    End If
                    secondegauche.signe2.text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        secondegauche.chiffre3.Text = chiffre3g
                        secondegauche.chiffre4.Text = chiffre1d

                    Else
                        secondegauche.chiffre3.Text = chiffre1d ' il réponds ici.
                        secondegauche.chiffre4.Text = chiffre3g
                    End If
                    secondegauche.signe2.text = ":"
                End If


            End If


            ' Row 3 is filled only when the piece below matched. It pairs that piece's h value
            ' with this piece's bottom value.
            If trh1 = 1 Then

                If operation = 1 Then
                    secondegauche.chiffre5.Text = chiffre4h
                    secondegauche.chiffre6.Text = chiffre1b
                    secondegauche.signe3.text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        secondegauche.chiffre5.Text = chiffre4h
                        secondegauche.chiffre6.Text = chiffre1b

                    Else
                        secondegauche.chiffre5.Text = chiffre1b ' il réponds ici.
                        secondegauche.chiffre6.Text = chiffre4h
                    End If
                    secondegauche.signe3.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        secondegauche.chiffre5.Text = chiffre4h
                        secondegauche.chiffre6.Text = chiffre1b
                    Else
                        secondegauche.chiffre5.Text = chiffre1b ' il réponds ici.
                        secondegauche.chiffre6.Text = chiffre4h
                    End If
                    secondegauche.signe3.text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        secondegauche.chiffre5.Text = chiffre4h
                        secondegauche.chiffre6.Text = chiffre1b

                    Else
                        secondegauche.chiffre5.Text = chiffre1b ' il réponds ici.
                        secondegauche.chiffre6.Text = chiffre4h
                    End If
                    secondegauche.signe3.text = ":"
                End If

            End If


            ' Rows with no touching neighbour show "/" in both operands and in the result, and the
            ' result box is disabled.
            If trd1 = 0 Then
                secondegauche.chiffre3.Text = "/"
                secondegauche.chiffre4.Text = "/"
                secondegauche.resultat2.Text = "/"
                secondegauche.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                secondegauche.chiffre5.Text = "/"
                secondegauche.chiffre6.Text = "/"
                secondegauche.resultat3.Text = "/"
                secondegauche.resultat3.Enabled = False
            End If

            ' The total box is disabled only when row 1 is the sole sum. With two or three rows it
            ' stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                secondegauche.total.Text = "/"
                secondegauche.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x" as a prefix. Labels of rows shown as "/" are not touched.
            If chiffremultiple = 1 Then

                secondegauche.m1.Text = nombrechiffre & " x"
                secondegauche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    secondegauche.m3.Text = nombrechiffre & " x"
                    secondegauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    secondegauche.m5.Text = nombrechiffre & " x"
                    secondegauche.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If


        '////////////////////////////////////////////////////////////////////////////////////////////////////////////////



        If trg1 = 0 Then

            ' Second attempt: this runs only if the first did not snap. The piece goes to the left
            ' of an anchor, so the anchor's g edge is tested and paired with this piece's right
            ' value chiffre1d.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" ' on déterminer la couleur du triangle de gauche

                                couleur_triangle()


                                ' The target is 30 px left of the anchor. Example: anchor at Left
                                ' 200, Top 100, and piece dropped at Left 165, Top 108. Then 165 −
                                ' 170 = −5 and 8 are both within ±10, so the piece snaps to Left
                                ' 170, Top 100.
                                If triangle8_3.Top - ctrl.Top <= 10 And triangle8_3.Top - ctrl.Top >= -10 And triangle8_3.Left - (ctrl.Left - 30) <= 10 And triangle8_3.Left - (ctrl.Left - 30) >= -10 Then


                                    ' The anchor's g edge passes with colour 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"


                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle8_3.Top = ctrl.Top
                                        triangle8_3.Left = ctrl.Left - 30
                                        triangle8_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        ' This rejection does not set Enabled back. It does not
                                        ' need to on the first candidate, because the piece is
                                        ' still enabled then.
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' This looks for a placed piece exactly 30 px to the left and tests its d edge with
            ' colour 1 or 4. Its value goes into chiffre3d, which the form pairs with chiffre1g.
            If trg2 = 1 Then
                ' pour droite bas
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" ' on déterminer la couleur du triangle de gauche

                                    couleur_triangle()


                                    If triangle8_3.Left - 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If


            ' The check below is the same as in the first attempt: a piece 53 px lower at the same
            ' Left, with an h edge of colour 3 or 4, and a result stored in chiffre4h.
            If trg2 = 1 Then
                'pour bas
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle8_3.Top + 53 = ctrl3.Top And triangle8_3.Left = ctrl3.Left Then


                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1


                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' This is the same occupancy check as before, now against the position the second
            ' attempt snapped to, or the drop position if nothing snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.Name <> "triangle8_3" Then

                                    triangle8_3.Enabled = True
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    triangle8_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' The second form uses the same layout as the first. The difference is that row 1
            ' pairs the anchor's g value with chiffre1d, and row 2 pairs the left neighbour's d
            ' value with chiffre1g.
            If trg2 = 1 Then

                Dim secondespaniol As New calculseul
                secondespaniol.Show()

                If operation = 1 Then
                    secondespaniol.chiffre1.Text = chiffre2g ' il réponds ici.
                    secondespaniol.chiffre2.Text = chiffre1d
                    secondespaniol.signe1.text = "+"

                ElseIf operation = 2 Then

                    ' Same ordering rule: the larger value goes first, and ties go to Else.
                    ' Example: chiffre2g 4 and chiffre1d 1 show 4 − 1.
                    If chiffre2g > chiffre1d Then
                        secondespaniol.chiffre1.Text = chiffre2g
                        secondespaniol.chiffre2.Text = chiffre1d

                    Else
                        secondespaniol.chiffre1.Text = chiffre1d
                        secondespaniol.chiffre2.Text = chiffre2g
                    End If
                    secondespaniol.signe1.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        secondespaniol.chiffre1.Text = chiffre2g ' il réponds ici.
                        secondespaniol.chiffre2.Text = chiffre1d
                    Else
                        secondespaniol.chiffre1.Text = chiffre1d
                        secondespaniol.chiffre2.Text = chiffre2g
                    End If
                    secondespaniol.signe1.text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        secondespaniol.chiffre1.Text = chiffre2g
                        secondespaniol.chiffre2.Text = chiffre1d

                    Else
                        secondespaniol.chiffre1.Text = chiffre1d
                        secondespaniol.chiffre2.Text = chiffre2g
                    End If
                    secondespaniol.signe1.text = ":"

                End If

                ' Row 2 is filled only when the left neighbour in this attempt matched (trd2).
                If trd2 = 1 Then

                    If operation = 1 Then
                        secondespaniol.chiffre3.Text = chiffre3d
                        secondespaniol.chiffre4.Text = chiffre1g ' il réponds ici.

                        secondespaniol.signe2.text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            secondespaniol.chiffre3.Text = chiffre3d
                            secondespaniol.chiffre4.Text = chiffre1g

                        Else
                            secondespaniol.chiffre3.Text = chiffre1g
                            secondespaniol.chiffre4.Text = chiffre3d
                        End If
                        secondespaniol.signe2.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            secondespaniol.chiffre3.Text = chiffre3d
                            secondespaniol.chiffre4.Text = chiffre1g ' il réponds ici.

                        Else
                            secondespaniol.chiffre3.Text = chiffre1g
                            secondespaniol.chiffre4.Text = chiffre3d
                        End If
                        secondespaniol.signe2.text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            secondespaniol.chiffre3.Text = chiffre3d
                            secondespaniol.chiffre4.Text = chiffre1g

                        Else
                            secondespaniol.chiffre3.Text = chiffre1g
                            secondespaniol.chiffre4.Text = chiffre3d
                        End If
                        secondespaniol.signe2.text = ":"

                    End If

                End If


                ' Row 3 comes from the piece below, and is read only when trh2 was set in this
                ' attempt.
                If trh2 = 1 Then

                    If operation = 1 Then
                        secondespaniol.chiffre5.Text = chiffre4h ' il réponds ici.
                        secondespaniol.chiffre6.Text = chiffre1b
                        secondespaniol.signe3.text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            secondespaniol.chiffre5.Text = chiffre4h
                            secondespaniol.chiffre6.Text = chiffre1b

                        Else
                            secondespaniol.chiffre5.Text = chiffre1b
                            secondespaniol.chiffre6.Text = chiffre4h
                        End If
                        secondespaniol.signe3.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            secondespaniol.chiffre5.Text = chiffre4h ' il réponds ici.
                            secondespaniol.chiffre6.Text = chiffre1b

                        Else
                            secondespaniol.chiffre5.Text = chiffre1b
                            secondespaniol.chiffre6.Text = chiffre4h
                        End If
                        secondespaniol.signe3.text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            secondespaniol.chiffre5.Text = chiffre4h
                            secondespaniol.chiffre6.Text = chiffre1b

                        Else
                            secondespaniol.chiffre5.Text = chiffre1b
                            secondespaniol.chiffre6.Text = chiffre4h
                        End If
                        secondespaniol.signe3.text = ":"

                    End If

                End If

                ' Rows without a neighbour are shown as "/" and disabled, as in the first form.
                If trd2 = 0 Then
                    secondespaniol.chiffre3.Text = "/"
                    secondespaniol.chiffre4.Text = "/"

                    secondespaniol.resultat2.Text = "/"
                    secondespaniol.resultat2.Enabled = False
                End If


                If trh2 = 0 Then
                    secondespaniol.chiffre5.Text = "/"
                    secondespaniol.chiffre6.Text = "/"
                    secondespaniol.resultat3.Text = "/"
                    secondespaniol.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    secondespaniol.total.Text = "/"
                    secondespaniol.total.Enabled = False
                End If


                ' The nombrechiffre prefixes are added only for rows that were filled.
                If chiffremultiple = 1 Then
                    secondespaniol.m1.Text = nombrechiffre & " x"
                    secondespaniol.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        secondespaniol.m3.Text = nombrechiffre & " x"
                        secondespaniol.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        secondespaniol.m5.Text = nombrechiffre & " x"
                        secondespaniol.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' ///////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////


        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt: this runs only when neither side snapped. The piece goes directly
            ' above an anchor, and the anchor's h edge is paired with this piece's bottom value
            ' chiffre1b.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" ' on déterminer la couleur du triangle de gauche

                                couleur_triangle()


                                ' The expression Top − ctrl.Top + 53 measures the distance from a
                                ' spot 53 px above the anchor. Example: anchor at Top 200, Left
                                ' 150, and piece dropped at Top 150, Left 155. That gives 3 and 5,
                                ' both within ±10, so the piece snaps to Top 147, Left 150.
                                If triangle8_3.Top - ctrl.Top + 53 <= 10 And triangle8_3.Top - ctrl.Top + 53 >= -10 And triangle8_3.Left - ctrl.Left <= 10 And triangle8_3.Left - ctrl.Left >= -10 Then


                                    ' The anchor's h edge passes with colour 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"


                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle8_3.Top = ctrl.Top - 53
                                        triangle8_3.Left = ctrl.Left
                                        triangle8_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_3.Top = triangle8_2.Top
                                        triangle8_3.Left = triangle8_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' This looks for a piece exactly 30 px to the left and tests its d edge with colour 1
            ' or 4. A match stores chiffre3d and sets trd3.
            If trg3 = 1 Then

                ' pour droite bas
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" ' on déterminer la couleur du triangle de gauche

                                    couleur_triangle()


                                    If triangle8_3.Left - 30 = ctrl2.Left And triangle8_3.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next

                Next
            End If

            ' Although placed where the other attempts check below, this scan tests the right-hand
            ' neighbour: Left + 30 at the same Top, with a g edge of colour 2 or 4. A match stores
            ' chiffre3g and also sets trd3.
            If trg3 = 1 Then

                'pour bas
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle8_3.Left + 30 = ctrl3.Left And triangle8_3.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle8_3.Top = triangle8_2.Top
                                            triangle8_3.Left = triangle8_2.Left
                                            triangle8_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' This is the occupancy check for the position the third attempt produced.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_3.Top = ctrl4.Top And triangle8_3.Left = ctrl4.Left And ctrl4.Name <> "triangle8_3" Then

                                    triangle8_3.Enabled = True
                                    triangle8_3.Top = triangle8_2.Top
                                    triangle8_3.Left = triangle8_2.Left
                                    triangle8_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' The third form's row 1 pairs the anchor's h value with chiffre1b, and row 2 pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim tierespaniol As New calculseul
                tierespaniol.Show()

                If operation = 1 Then
                    tierespaniol.chiffre1.Text = chiffre2h ' il réponds ici.
                    tierespaniol.chiffre2.Text = chiffre1b

                    tierespaniol.signe1.text = "+"
                ElseIf operation = 2 Then

                    ' Subtraction and division again put the larger value first. Example:
                    ' chiffre2h 5 and chiffre1b 2 show 5 − 2.
                    If chiffre2h > chiffre1b Then
                        tierespaniol.chiffre1.Text = chiffre2h
                        tierespaniol.chiffre2.Text = chiffre1b

                    Else
                        tierespaniol.chiffre1.Text = chiffre1b
                        tierespaniol.chiffre2.Text = chiffre2h
                    End If
                    tierespaniol.signe1.text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        tierespaniol.chiffre1.Text = chiffre2h ' il réponds ici.
                        tierespaniol.chiffre2.Text = chiffre1b

                    Else
                        tierespaniol.chiffre1.Text = chiffre1b
                        tierespaniol.chiffre2.Text = chiffre2h
                    End If
                    tierespaniol.signe1.text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        tierespaniol.chiffre1.Text = chiffre2h
                        tierespaniol.chiffre2.Text = chiffre1b

                    Else
                        tierespaniol.chiffre1.Text = chiffre1b
                        tierespaniol.chiffre2.Text = chiffre2h
                    End If
                    tierespaniol.signe1.text = ":"

                End If

                ' Row 2 is filled whenever trd3 is 1, which either of the two side scans in this
                ' attempt can set.
                If trd3 = 1 Then

                    If operation = 1 Then
                        tierespaniol.chiffre3.Text = chiffre3d ' il réponds ici.
                        tierespaniol.chiffre4.Text = chiffre1g

                        tierespaniol.signe2.text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            tierespaniol.chiffre3.Text = chiffre3d
                            tierespaniol.chiffre4.Text = chiffre1g

                        Else
                            tierespaniol.chiffre3.Text = chiffre1g
                            tierespaniol.chiffre4.Text = chiffre3d
                        End If
                        tierespaniol.signe2.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            tierespaniol.chiffre3.Text = chiffre3d ' il réponds ici.
                            tierespaniol.chiffre4.Text = chiffre1g

                        Else
                            tierespaniol.chiffre3.Text = chiffre1g
                            tierespaniol.chiffre4.Text = chiffre3d
                        End If
                        tierespaniol.signe2.text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            tierespaniol.chiffre3.Text = chiffre3d
                            tierespaniol.chiffre4.Text = chiffre1g

                        Else
                            tierespaniol.chiffre3.Text = chiffre1g
                            tierespaniol.chiffre4.Text = chiffre3d
                        End If
                        tierespaniol.signe2.text = ":"

                    End If
                End If

                If trh3 = 1 Then


                    If operation = 1 Then
                        tierespaniol.chiffre5.Text = chiffre4h ' il réponds ici.
                        tierespaniol.chiffre6.Text = chiffre1b

                        tierespaniol.signe3.text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            tierespaniol.chiffre5.Text = chiffre4h
                            tierespaniol.chiffre6.Text = chiffre1b

                        Else
                            tierespaniol.chiffre5.Text = chiffre1b
                            tierespaniol.chiffre6.Text = chiffre4h
                        End If
                        tierespaniol.signe3.text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            tierespaniol.chiffre5.Text = chiffre4h ' il réponds ici.
                            tierespaniol.chiffre6.Text = chiffre1b

                        Else
                            tierespaniol.chiffre5.Text = chiffre1b
                            tierespaniol.chiffre6.Text = chiffre4h
                        End If
                        tierespaniol.signe3.text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            tierespaniol.chiffre5.Text = chiffre4h
                            tierespaniol.chiffre6.Text = chiffre1b

                        Else
                            tierespaniol.chiffre5.Text = chiffre1b
                            tierespaniol.chiffre6.Text = chiffre4h
                        End If
                        tierespaniol.signe3.text = ":"

                    End If

                End If

                ' Rows without a neighbour get "/" and a disabled result box, as in the other
                ' forms.
                If trd3 = 0 Then
                    tierespaniol.chiffre3.Text = "/"
                    tierespaniol.chiffre4.Text = "/"

                    tierespaniol.resultat2.Text = "/"
                    tierespaniol.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    tierespaniol.chiffre5.Text = "/"
                    tierespaniol.chiffre6.Text = "/"
                    tierespaniol.resultat3.Text = "/"
                    tierespaniol.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    tierespaniol.total.Text = "/"
                    tierespaniol.total.Enabled = False
                End If

                ' The prefixes follow the same rule as in the other two forms, and only rows that
                ' were filled get them.
                If chiffremultiple = 1 Then
                    tierespaniol.m1.Text = nombrechiffre & " x"
                    tierespaniol.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        tierespaniol.m3.Text = nombrechiffre & " x"
                        tierespaniol.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        tierespaniol.m5.Text = nombrechiffre & " x"
                        tierespaniol.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' The placement counter and its label go up once for each accepted drop, whichever attempt
        ' snapped the piece. Rejected drops never reach this point because they leave through Exit
        ' Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' A drop that matched no anchor sends the piece back to triangle8_2's position. Its
        ' Enabled state is not changed here, so it can still be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle8_3.Top = triangle8_2.Top
            triangle8_3.Left = triangle8_2.Left
        End If

    End Sub

End Class
