' Handles the release of the draggable piece triangle57_1. A right click swaps it for its twin
' triangle57_2; any other button tries to snap it next to an already placed piece. There are three
' passes, run in order: one against a neighbour on its left, one against a neighbour on its right,
' and one against a neighbour below it. Each later pass runs only if no earlier one snapped. After
' a snap, the piece's other sides are checked against placed pieces at exact offsets, using
' couleur_triangle and chiffrage on a name built from the neighbour and a side letter, and the
' drop is refused if the piece overlaps a placed odd-numbered triangle. A successful drop opens a
' calculseul form with up to three operations built from the paired side numbers, starts Timer2
' and bumps the counter; a refusal sends the piece back to triangle57_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle57_1 and returns nothing. Its results are left in
    ''' form fields (the tr flags, the chiffre values, gauche, compteurtriangle) and in the position
    ''' and Enabled state of triangle57_1. Enabled = False is the state every neighbour search looks
    ''' for in other triangles, and the piece takes that state itself after a snap.
    ''' </summary>
    Private Sub triangle57_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_1.MouseUpEvent
        ' Button 2 is the right button and swaps triangle57_1 for triangle57_2. The placement code
        ' below does not run afterwards.
        If e.button = 2 Then

            triangle57_1.Visible = False
            triangle57_2.Visible = True

            ' BringToFront changes the z-order, so the twin is drawn above any overlapping control
            ' in Panel1 and gets the clicks on that spot.
            triangle57_2.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears the drag flag, but any button other than 2, such as the middle one,
        ' still falls through to the placement logic below.
        If e.button = 1 Then _mouseDown = False



        'PARTIE DROITE
        trg1 = 0
        ' All nine flags are cleared on every release. trg1, trg2 and trg3 mark a snap in the
        ' left-neighbour, right-neighbour and below-neighbour passes. The trd and trh flags mark a
        ' further matching side found after that snap. Together they decide which passes run and
        ' which rows of the calculseul form get filled.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece's three sides. chiffre1g is paired with the neighbour
        ' touching its left side, chiffre1d with the one on its right, and chiffre1b with the one
        ' below. They are always the fixed operand of a calculation row.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 3

        ' First pass: scan the names triangle1_2 to triangle61_6, with only even second indexes,
        ' 183 names in all. Each name costs a full walk of Panel1.Controls, and a name with no
        ' matching control is simply skipped.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2


                ' For example a = 12 and b = 4 give triangle12_4.
                triangle = "triangle" + a.ToString() + "_" + b.ToString()

                ' Only controls held directly by Panel1 are visited; a triangle inside another
                ' container is not found.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) pieces count as anchors, and only those whose Top
                        ' lies above socle1.Top minus one triangle height. Pieces at or below that
                        ' line are ignored here, but the later exact-offset checks have no such
                        ' limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_4 gives 12_4 and couleur1 becomes coul12_4d, naming that
                            ' neighbour's d side. couleur is read right after couleur_triangle
                            ' runs on it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()

                            ' Snap window: within 10 pixels vertically of the anchor, and within
                            ' 10 pixels of a spot 30 pixels to its right. Example: anchor at Left
                            ' 200, Top 100 and piece at Left 236, Top 95 give 236 - 230 = 6 and 95
                            ' - 100 = -5. Both are inside the window, so the piece snaps to Left
                            ' 230, Top 100.
                            If triangle57_1.Top - ctrl.Top <= 10 And triangle57_1.Top - ctrl.Top >= -10 And (triangle57_1.Left - (ctrl.Left + 30)) <= 10 And triangle57_1.Left - (ctrl.Left + 30) >= -10 Then


                                ' A couleur from 1 to 4 accepts this side; any other value refuses
                                ' the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given the same side name, and its chiffred
                                    ' result is kept as the neighbour's number for the first row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred


                                    ' Exact coordinates matter here, because every later side and
                                    ' overlap check compares positions with strict equality rather
                                    ' than the 10-pixel window.
                                    triangle57_1.Top = ctrl.Top

                                    triangle57_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loop does not stop,
                                    ' so a later anchor inside the window, measured from the
                                    ' already moved position, would move the piece again and
                                    ' overwrite chiffre2d.
                                    triangle57_1.Enabled = False
                                    trg1 = 1


                                Else
                                    ' Refusal: the piece jumps to triangle57_2's current position
                                    ' and the handler ends. No form opens and the counter does not
                                    ' change.
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left

                                    Exit Sub


                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-side check, run only after a first-pass snap. A placed even-indexed triangle must
        ' sit exactly 30 pixels to the right at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" + c.ToString() + "_" + d.ToString()

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' This time the neighbour's g side is read, the side facing this
                                ' piece.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()

                                ' The anchor just snapped to lies 30 pixels to the left, so it can
                                ' never match this test.
                                If (triangle57_1.Left + 30) = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then


                                    ' Only couleur 3 or 4 is accepted on a g side. The number
                                    ' found, chiffre3g, becomes the first operand of the second
                                    ' row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the piece goes back to
                                        ' triangle57_2's position and Enabled is restored so it
                                        ' can be dragged again. trg1 stays 1, but the exit skips
                                        ' the form and the counter.
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        triangle57_1.Enabled = True
                                        Exit Sub


                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Below check: a placed even-indexed triangle exactly 53 pixels lower at the same Left,
        ' whose h side is read.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2


                    triangle3 = "triangle" + f.ToString() + "_" + g.ToString()

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()

                                If (triangle57_1.Top + 53) = ctrl3.Top And triangle57_1.Left = ctrl3.Left Then


                                    ' Only couleur 2 or 4 passes on an h side. chiffre4h becomes
                                    ' the first operand of the third row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        triangle57_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not the first pass snapped. If any placed odd-indexed
        ' triangle (second index 1, 3 or 5) has exactly the same Top and Left as this piece, the
        ' drop is undone. The name test excludes triangle57_1 itself, which is in this scan and,
        ' once disabled by a snap, would always match its own position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                'Propriétés du triangle vert

                triangle4 = "triangle" + h.ToString() + "_" + i.ToString()

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then
                                triangle57_1.Enabled = True
                                triangle57_1.Top = triangle57_2.Top
                                triangle57_1.Left = triangle57_2.Left
                                triangle57_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul instance is shown on each successful first-pass drop. Timer2 is started
        ' and valide's text is set to 1 before the rows are filled.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()


            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the arithmetic: 1 adds, 2 subtracts, 3 multiplies, 4 divides. With
            ' any other value the operand fields and signs are left as the new form has them,
            ' while the unused-row handling below still runs.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. For example, a neighbour value of 4
                ' against chiffre1g 1 shows 4 - 1. Equal values take the Else branch, with
                ' chiffre1g first.
                If (chiffre2d) > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds. A result of 1 puts the neighbour's number first; 2 puts
                ' this piece's number first.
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
                ' Division uses the same larger-first order as subtraction, so the first operand
                ' is never the smaller one.
                If (chiffre2d) > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-side check matched. It pairs chiffre3g
            ' with chiffre1d under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre3g) > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own order, so two rows of one form can be
                    ' laid out differently.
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
                    If (chiffre3g) > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the below check matched. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre4h) > chiffre1b Then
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
                    If (chiffre4h) > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row with no matching side is filled with slashes and its result box is disabled,
            ' so it cannot be answered.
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

            ' When only the first row is used, the total field is blanked and locked as well,
            ' leaving resultat1's row as the only one to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operands of every used row get a label reading
            ' nombrechiffre followed by " x". Rows left unused keep whatever labels the form has.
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

        'PARTIE GAUCHE
        If trg1 = 0 Then
            ' Second pass, reached only when the first pass did not snap. It uses the same scan
            ' and height limit, but the piece must be near a spot 30 pixels to the left of the
            ' anchor. The anchor then becomes its right neighbour, and the anchor's g side is
            ' read.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2


                    triangle = "triangle" + a.ToString() + "_" + b.ToString()

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()

                                ' Example: anchor at Left 200, Top 100 and piece at Left 165, Top
                                ' 108 give 165 - 170 = -5 and 8. Both are within 10, so the piece
                                ' snaps to Left 170, Top 100.
                                If triangle57_1.Top - ctrl.Top <= 10 And triangle57_1.Top - ctrl.Top >= -10 And triangle57_1.Left - (ctrl.Left - 30) <= 10 And triangle57_1.Left - (ctrl.Left - 30) >= -10 Then


                                    ' Only couleur 3 or 4 passes for a g side, as in the first
                                    ' pass's right-side check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg


                                        triangle57_1.Top = ctrl.Top

                                        triangle57_1.Left = ctrl.Left - 30
                                        triangle57_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is never cleared by this
                                        ' handler, so it stays 1 through later drops of any kind.
                                        gauche = 1


                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left

                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a right-neighbour snap, look for a placed piece exactly 30 pixels further left
            ' at the same Top. Its d side faces this piece, accepts couleur 1 to 4, and supplies
            ' chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString()

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    ' The anchor sits 30 pixels to the right after the snap, so it
                                    ' never satisfies this exact left offset.
                                    If (triangle57_1.Left - 30) = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub


                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


                ' The below check runs inside the same trg2 block, as in the first pass: exactly
                ' 53 pixels down, same Left, h side, couleur 2 or 4.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString()

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()

                                    If (triangle57_1.Top + 53) = ctrl3.Top And triangle57_1.Left = ctrl3.Left Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check again, run whenever the first pass did not snap, whether or not this
            ' pass did.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    'Propriétés du triangle vert

                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString()

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then
                                    triangle57_1.Enabled = True
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    triangle57_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a right-neighbour snap. The first row pairs chiffre2g with chiffre1d, the
            ' second row pairs chiffre3d with chiffre1g, and the third row pairs chiffre4h with
            ' chiffre1b.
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
                    ' Same larger-first rule. For example, chiffre2g 5 against chiffre1d 6 puts 6
                    ' first, giving 6 - 5.
                    If (chiffre2g) > chiffre1d Then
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
                    If (chiffre2g) > chiffre1d Then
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
                        If (chiffre3d) > chiffre1g Then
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
                        If (chiffre3d) > chiffre1g Then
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
                        If (chiffre4h) > chiffre1b Then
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
                        If (chiffre4h) > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Unused rows are locked exactly as in the first pass, now driven by trd2 and
                ' trh2.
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


        'PARTIE DU TRIANGLE DU BAS
        If trg1 = 0 And trg2 = 0 Then
            ' Third pass, only when neither side pass snapped. The anchor must lie about 53 pixels
            ' below the piece with nearly the same Left, and the anchor's h side is read.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2


                    triangle = "triangle" + a.ToString() + "_" + b.ToString()

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()

                                ' Top - anchor.Top + 53 is the distance from the piece to a spot
                                ' 53 pixels above the anchor. Example: anchor at Top 300, Left 120
                                ' and piece at Top 250, Left 126 give 250 - 300 + 53 = 3 and 6.
                                ' The piece snaps to Top 247, Left 120.
                                If triangle57_1.Top - ctrl.Top + 53 <= 10 And triangle57_1.Top - ctrl.Top + 53 >= -10 And triangle57_1.Left - ctrl.Left <= 10 And triangle57_1.Left - ctrl.Left >= -10 Then


                                    ' Only couleur 2 or 4 passes for an h side. chiffre2h becomes
                                    ' the first row's number, paired with chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh


                                        triangle57_1.Top = ctrl.Top - 53

                                        triangle57_1.Left = ctrl.Left
                                        triangle57_1.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left

                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a snap above an anchor, look for a placed piece exactly 30 pixels to the left
            ' at the same Top. Its d side accepts couleur 1 to 4 and fills chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString()

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    If (triangle57_1.Left - 30) = ctrl2.Left And triangle57_1.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Then look for one exactly 30 pixels to the right. Its g side accepts couleur 3 or 4
            ' and fills chiffre3g. Both this check and the left one set trd3, and a refusal in
            ' either undoes the snap.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString()

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()

                                    If (triangle57_1.Left + 30) = ctrl3.Left And triangle57_1.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle57_1.Top = triangle57_2.Top
                                            triangle57_1.Left = triangle57_2.Left
                                            triangle57_1.Enabled = True
                                            Exit Sub


                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Overlap check for the third pass, run whenever both side passes failed.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    'Propriétés du triangle vert

                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString()

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle57_1.Top = ctrl4.Top And triangle57_1.Left = ctrl4.Left And ctrl4.Name <> "triangle57_1" Then
                                    triangle57_1.Enabled = True
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    triangle57_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a snap above an anchor. The first row pairs chiffre2h with chiffre1b; the
            ' second and third rows follow trd3 and trh3 with the same operation rules as the
            ' other passes.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()


                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If (chiffre2h) > chiffre1b Then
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
                    If (chiffre2h) > chiffre1b Then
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
                        If (chiffre3d) > chiffre1g Then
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
                        If (chiffre3d) > chiffre1g Then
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
                        If (chiffre4h) > chiffre1b Then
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
                        If (chiffre4h) > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Locking of unused rows and the total, driven by trd3 and trh3.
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

        ' The counter rises by one for each release that snapped in some pass and passed every
        ' later check. Refusals leave the handler earlier, so the count is unchanged. compteur
        ' shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no pass snapped, the piece returns to triangle57_2's position, so a drop far from
        ' every placed piece does not stay where it was released.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_1.Top = triangle57_2.Top
            triangle57_1.Left = triangle57_2.Left
        End If

    End Sub
End Class
