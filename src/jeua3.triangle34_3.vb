Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The event comes from the ActiveX picture control; e.button is 2 for the right button and 1
    ''' for the left, and only 2 leaves before the placement logic.
    ''' </summary>
    Private Sub triangle34_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_3.MouseUpEvent
        ' Rotation is done by swapping controls: triangle34_3 is hidden and triangle34_4 is shown
        ' and raised above its siblings. Nothing is placed, counted or reverted on a right
        ' release, and this handler does not move triangle34_4.
        If e.button = 2 Then 'bouton droit = rotation
            triangle34_3.Visible = False
            triangle34_4.Visible = True
            triangle34_4.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button, but the placement logic below runs for
        ' every release that is not a right click.
        If e.button = 1 Then _mouseDown = False
        ' These flags are shared fields read by every later block and by the final counter test,
        ' so they must be zeroed on each release. trg1, trg2 and trg3 mark a snap to the right of,
        ' to the left of or on top of an anchor. The trd and trh flags with the same digit mark
        ' extra neighbours found for that placement.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' The piece's own edge numbers. chiffre1g is paired with whatever touches its left side,
        ' chiffre1d with its right side and chiffre1b with what lies 53 pixels below or, in
        ' placement 3, the anchor underneath.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 3

        ' Placement 1 scans the 183 names triangle1_2 to triangle61_6 with suffix 2, 4 or 6, each
        ' compared against every control of Panel1. Only controls following that naming can act as
        ' anchors.
        For a = 1 To 61 Step 1 'colonne
            For b = 2 To 6 Step 2 'ligne
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be fixed (disabled) and lie higher than socle1's
                        ' top minus one triangle height; the side-neighbour checks further down do
                        ' not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si le triangle a déjà reçu son socle ou un triangle
                            ' Mid from character 9 drops the eight-letter prefix, so triangle12_4
                            ' gives coul12_4d. couleur is read right after couleur_triangle runs
                            ' with couleur1 set, so these two lines must stay in this order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece's top-left must lie within 10 pixels, in each axis, of the
                            ' point 30 pixels right of the anchor. Example: anchor at Top 200,
                            ' Left 100 and piece dropped at Top 205, Left 125 gives differences 5
                            ' and 125 - 130 = -5, so the piece is accepted and moved to Top 200,
                            ' Left 130.
                            If triangle34_3.Top - ctrl.Top <= 10 And triangle34_3.Top - ctrl.Top >= -10 And triangle34_3.Left - (ctrl.Left + 30) <= 10 And triangle34_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 2 and 4 on the anchor's right (d) edge accept the
                                ' contact.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage, run with chiffre naming the same edge, leaves the
                                    ' anchor's number in chiffred. It is copied into chiffre2d at
                                    ' once because later chiffrage calls reuse chiffred for other
                                    ' edges.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle34_3.Top = ctrl.Top
                                    triangle34_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as fixed, the same test every scan
                                    ' here uses to recognise placed triangles. The revert paths
                                    ' below set Enabled back to True so the piece can be dragged
                                    ' again.
                                    triangle34_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A clash inside the snap window puts the piece back at
                                    ' triangle34_2's position and leaves without counting or
                                    ' opening a form, so placements 2 and 3 are never tried on
                                    ' this release.
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' The right-neighbour search runs only after a snap. From then on, positions are exact, so
        ' plain equality replaces the 10-pixel window.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1 'colonne
                For d = 2 To 6 Step 2 'ligne
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A fixed even-suffixed triangle at exactly Left + 30 and the same
                                ' Top touches the piece's right side. Its left (g) edge must carry
                                ' colour 1 or 4, and its number goes to chiffre3g.
                                If triangle34_3.Left + 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with a neighbour undoes the snap, including
                                        ' re-enabling the piece, and ends the handler before any
                                        ' form is opened.
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        triangle34_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' The lower-neighbour search also runs only after a snap.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1 'colonne
                For g = 2 To 6 Step 2 'ligne

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' A fixed triangle exactly 53 pixels below at the same Left must
                                ' show colour 3 or 4 on its h edge; its number goes to chiffre4h.
                                If triangle34_3.Top + 53 = ctrl3.Top And triangle34_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        triangle34_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' This overlap check scans odd suffixes _1, _3 and _5 and runs whether or not the piece
        ' snapped. A fixed triangle at exactly the piece's Top and Left blocks the release.
        For h = 1 To 61 Step 1 'colonne
            For i = 1 To 5 Step 2       'Pour les plots
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips the piece itself: triangle34_3 is column 34 with
                            ' odd suffix 3, and once snapped and disabled it would otherwise match
                            ' its own position.
                            If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                ' Reverting here re-enables the piece and returns it to
                                ' triangle34_2's position, then exits before the form or the
                                ' counter is touched.
                                triangle34_3.Enabled = True
                                triangle34_3.Top = triangle34_2.Top
                                triangle34_3.Left = triangle34_2.Left
                                triangle34_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each successful placement 1 opens a new calculseul form. Row 1 pairs the anchor's
        ' right-edge number chiffre2d with the piece's left-edge number chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign and operand order: 1 keeps the order, 2 and 4 put the
            ' larger number first, and 3 picks the order at random. Any other value leaves row 1
            ' unfilled.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example for operation 2: chiffre2d = 5 against chiffre1g = 2 gives 5 > 2, so the
                ' row reads 5 - 2. Equal numbers take the Else branch, which shows the same values
                ' either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds from the system timer before the draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int truncates
                ' it to 1 or 2. With 1, chiffre2d stays first; with 2, the operands swap.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. Example: chiffre2d = 3
                ' against chiffre1g = 2 shows 3 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right neighbour was found. It pairs that neighbour's
            ' left-edge number chiffre3g with the piece's right-edge number chiffre1d, under the
            ' same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for operation 2: chiffre3g = 4 against chiffre1d = 8 fails the test,
                    ' so the row reads 8 - 4.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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

            ' Row 3 pairs the lower neighbour's h-edge number chiffre4h with the piece's
            ' lower-edge number chiffre1b.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
            ' A row with no neighbour shows slashes in both operands and its result box, and that
            ' result box is disabled.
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
            ' The total box is disabled only when both extra rows are missing; with only row 1
            ' present there is nothing to sum.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand of row 1 and of each filled extra row gets
            ' the label nombrechiffre followed by x. Rows shown as slashes keep their labels
            ' unchanged.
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

        ' Placement 2 is reached only when placement 1 found no anchor inside its window, because
        ' a window match there either snapped the piece or exited on a clash.
        If trg1 = 0 Then


            For a = 1 To 61 Step 1 'colonne
                For b = 2 To 6 Step 2 'ligne
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si le triangle a déjà reçu son socle ou un triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This mirrors placement 1: the target point is 30 pixels left of
                                ' the anchor. Example: anchor at Left 100 and piece at Left 75
                                ' gives 75 - 70 = 5, which is inside the window, so the piece
                                ' moves to Left 70.
                                If triangle34_3.Top - ctrl.Top <= 10 And triangle34_3.Top - ctrl.Top >= -10 And triangle34_3.Left - (ctrl.Left - 30) <= 10 And triangle34_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's left (g) edge now faces the piece, so the
                                    ' accepted colour codes are 1 and 4, and its number ends up in
                                    ' chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_3.Top = ctrl.Top
                                        triangle34_3.Left = ctrl.Left - 30
                                        triangle34_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Left-neighbour search for placement 2, run only after the snap.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1 'colonne
                    For d = 2 To 6 Step 2 'ligne
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A fixed triangle exactly 30 pixels to the left at the same
                                    ' Top must show colour 2 or 4 on its right (d) edge; its
                                    ' number goes to chiffre3d.
                                    If triangle34_3.Left - 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The lower-neighbour search is the same as in placement 1 and writes into the same
            ' shared chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1 'colonne
                    For g = 2 To 6 Step 2 'ligne

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle34_3.Top + 53 = ctrl3.Top And triangle34_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap check as in placement 1, again run whether or not the piece snapped.
            For h = 1 To 61 Step 1 'colonne
                For i = 1 To 5 Step 2       'Pour les plots
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                    triangle34_3.Enabled = True
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    triangle34_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In the form for placement 2, row 1 pairs the anchor's left-edge number chiffre2g
            ' with the piece's right-edge number chiffre1d.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for operation 2: chiffre2g = 9 against chiffre1d = 8 passes the
                    ' test, so the row reads 9 - 8.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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

                ' Row 2 pairs the left neighbour's right-edge number chiffre3d with the piece's
                ' left-edge number chiffre1g.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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

                ' Row 3 uses the lower neighbour exactly as in placement 1.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Missing rows and the total are shown as slashes and disabled by the same rules
                ' as in placement 1.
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
                ' Labels follow the same rule as in placement 1, keyed on trd2 and trh2.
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
        ' Placement 3 is tried only when neither side placement succeeded. It puts the piece
        ' directly on top of an anchor, whose h edge must carry colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1 'colonne
                For b = 2 To 6 Step 2 'ligne
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'si le triangle a déjà reçu son socle ou un triangle
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred on the point 53 pixels above the anchor at
                                ' the same Left. Example: anchor at Top 200 and piece dropped at
                                ' Top 150 gives 150 - 200 + 53 = 3, so the piece is accepted and
                                ' moved to Top 147.
                                If triangle34_3.Top - ctrl.Top + 53 <= 10 And triangle34_3.Top - ctrl.Top + 53 >= -10 And triangle34_3.Left - ctrl.Left <= 10 And triangle34_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h-edge number is kept in chiffre2h, and row
                                        ' 1 of the form pairs it with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle34_3.Top = ctrl.Top - 53
                                        triangle34_3.Left = ctrl.Left
                                        triangle34_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_3.Top = triangle34_2.Top
                                        triangle34_3.Left = triangle34_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The left-neighbour search for placement 3 matches the one in placement 2: colour 2
            ' or 4 on the d edge, with the number stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1 'colonne
                    For d = 2 To 6 Step 2 'ligne
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_3.Left - 30 = ctrl2.Left And triangle34_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This search looks 30 pixels to the right and checks the neighbour's g edge for
            ' colour 1 or 4, storing its number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1 'colonne
                    For g = 2 To 6 Step 2 'ligne

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact equality is used here as well, since the piece has
                                    ' already been snapped above its anchor.
                                    If triangle34_3.Left + 30 = ctrl3.Left And triangle34_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle34_3.Top = triangle34_2.Top
                                            triangle34_3.Left = triangle34_2.Left
                                            triangle34_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap check as in the other placements.
            For h = 1 To 61 Step 1 'colonne
                For i = 1 To 5 Step 2       'Pour les plots
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_3.Top = ctrl4.Top And triangle34_3.Left = ctrl4.Left And ctrl4.Name <> "triangle34_3" Then
                                    triangle34_3.Enabled = True
                                    triangle34_3.Top = triangle34_2.Top
                                    triangle34_3.Left = triangle34_2.Left
                                    triangle34_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the form for placement 3, row 1 pairs the anchor's h-edge number chiffre2h with
            ' the piece's lower-edge number chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for operation 2: chiffre2h = 1 against chiffre1b = 3 fails the test,
                    ' so the row reads 3 - 1.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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

                ' When trd3 is set, row 2 pairs chiffre3d with the piece's left-edge number
                ' chiffre1g.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Missing rows and the total are shown as slashes and disabled by the same rules
                ' as in the other placements.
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
                ' Labels follow the same rule, keyed on trd3 and trh3.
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

        ' In a single-line If, the statements after the colon belong to the If. So the counter is
        ' incremented and compteur refreshed only when a placement succeeded, and any release that
        ' left through Exit Sub never gets here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle

        ' With no anchor found, the piece goes back to triangle34_2's position. Enabled is left
        ' alone because no placement disabled the piece on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_3.Top = triangle34_2.Top
            triangle34_3.Left = triangle34_2.Left
        End If

    End Sub
End Class
