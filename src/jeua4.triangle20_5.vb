' Handles the mouse release on the movable piece triangle20_5. A right click swaps it for
' triangle20_6. Otherwise the piece is tested against pieces already placed in Panel1, and it is
' either snapped next to one of them or sent back to where triangle20_2 sits. Three placements are
' tried in turn, each only if the previous one failed: to the right of a placed piece, to its
' left, then above it. After a first match, the other sides are checked at exact offsets, and a
' further check makes sure no odd-suffixed placed piece already occupies the same spot. Every side
' test assigns a "coul" key and then reads couleur, chiffred, chiffreg or chiffreh back through
' form-level fields after calling couleur_triangle or chiffrage. An accepted placement opens a
' calculseul window with one operand pair per matched side and increments compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every result passes between steps through form-level fields: the flags trg1..trh3, the
    ''' chiffre values and couleur. The order of the blocks below matters, because each later block
    ''' reads flags or positions set by an earlier one.
    ''' </summary>
    Private Sub triangle20_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_5.MouseUpEvent
        ' A button value of 2 swaps which of the two pieces is visible and returns at once. No
        ' placement is attempted, the counter is untouched, and _mouseDown is not cleared on this
        ' path.
        If e.button = 2 Then
            triangle20_5.Visible = False
            triangle20_6.Visible = True
            triangle20_6.BringToFront()
            Exit Sub
        End If
        ' Only a button value of 1 clears _mouseDown. Any value other than 2 still goes on to the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are form-level, so they must be cleared on every release. Without the
        ' reset, a flag left over from an earlier drop could choose the wrong branch or fill the
        ' calculation window with stale rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed operands for this piece. The window pairs chiffre1g with a neighbour's d value,
        ' chiffre1d with a neighbour's g value and chiffre1b with a neighbour's h value.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1b = 1

        'test triangle jaune
        For a = 1 To 61
            ' The two loops build 183 names, triangle1_2 to triangle61_6, using only even
            ' suffixes. For each name the whole of Panel1.Controls is scanned, and names with no
            ' matching control simply find nothing.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                '-------------------------------------------------couche jaune (gauche) sur couche rouge (droite)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Placed pieces are disabled; this method does the same to triangle20_5
                        ' when it snaps. The Top limit only accepts pieces whose top lies above
                        ' socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then   'voir si toucher lateral gauche du triangle jaune
                            ' Mid from position 9 drops the 8-character "triangle" prefix. For
                            ' example, "triangle20_4" gives "20_4", so the key becomes
                            ' "coul20_4d", the right side of the placed piece that triangle20_5
                            ' would sit against.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be assigned before this call, because the test just
                            ' after it reads couleur.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels on each axis of the spot
                            ' (ctrl.Left + 30, ctrl.Top). Example: ctrl at Left 100, Top 200 and
                            ' triangle20_5 at Left 135, Top 195 gives 135 − 130 = 5 and 195 − 200
                            ' = −5, so the piece snaps.
                            If triangle20_5.Top - ctrl.Top <= 10 And triangle20_5.Top - ctrl.Top >= -10 And triangle20_5.Left - (ctrl.Left + 30) <= 10 And triangle20_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a d side, couleur values 3 and 4 are accepted. The value 4 is
                                ' accepted in every side test in this method.
                                If couleur = 3 Or couleur = 4 Then
                                    ' The same key as couleur1 is handed to chiffrage, and
                                    ' chiffred is then copied into chiffre2d for the first row of
                                    ' the calculation window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps to the exact grid position and disables the piece. The
                                    ' exact-equality tests that follow rely on these coordinates,
                                    ' and the overlap check relies on the disabled state.
                                    triangle20_5.Top = ctrl.Top
                                    triangle20_5.Left = ctrl.Left + 30
                                    triangle20_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Wrong colour: the piece goes back to triangle20_2's
                                    ' position. Enabled is left as it is because it was not yet
                                    ' cleared. Exiting here skips the counter and the window.
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        '-------------------------------------------------couche jaune (droite) sur couche bleue (gauche)
        If trg1 = 1 Then

            ' Runs only after the snap. The test uses exact equality because triangle20_5 now sits
            ' on the grid, so a neighbour on its right must be exactly 30 pixels further
            ' left-to-right at the same Top.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the first test, there is no socle1 height limit here; any
                            ' disabled even-suffixed piece qualifies.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: triangle20_5 at Left 130, Top 200 matches a neighbour
                                ' at Left 160, Top 200, and that neighbour's g side is tested.
                                If triangle20_5.Left + 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then
                                    ' On a g side, couleur values 1 and 4 are accepted. The value
                                    ' goes into chiffre3g and sets trd1 for the second row of the
                                    ' window.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        triangle20_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '-------------------------------------------------couche jaune (haut) sur couche verte (bas)
        If trg1 = 1 Then

            ' Checks for a piece directly below. The vertical step is 53 pixels, so a neighbour
            ' counts only when its Top equals triangle20_5.Top + 53 at the same Left.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: triangle20_5 at Top 200, Left 130 matches a piece at
                                ' Top 253, Left 130, and that piece's h side is tested.
                                If triangle20_5.Top + 53 = ctrl3.Top And triangle20_5.Left = ctrl3.Left Then
                                    ' On an h side, couleur values 2 and 4 are accepted. The value
                                    ' goes into chiffre4h, which all three branches use for the
                                    ' third row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same undo as for the right-hand neighbour: back to
                                        ' triangle20_2's position, re-enabled, and no window
                                        ' opened.
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        triangle20_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '-------------------------------------------------vérifier si autre triangle recouvert
        For h = 1 To 61
            ' Scans only odd suffixes 1, 3 and 5. triangle20_5 is itself odd and is disabled after
            ' a snap, so it must be excluded by name, or it would always find itself.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then    'couleur identique
                            ' Any other placed odd-suffixed piece at exactly the same Top and Left
                            ' means the spot is taken, so the drop is undone.
                            If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                triangle20_5.Enabled = True
                                triangle20_5.Top = triangle20_2.Top
                                triangle20_5.Left = triangle20_2.Left
                                triangle20_5.Enabled = True
                                ' Leaving here throws away the flags set above, so neither the
                                ' window nor the counter update happens for an occupied spot.
                                Exit Sub

                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' A new calculseul window is created and shown for each accepted placement. The first row
        ' pairs the neighbour's value chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            ' operation selects the sign: 1 is +, 2 is −, 3 is x, 4 is :. Any other value leaves
            ' the row's operands and sign unset.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the result is not negative.
                ' Example: chiffre2d = 3 and chiffre1g = 7 shows 7 − 3. When the values are equal,
                ' the Else branch puts chiffre1g first, which reads the same.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd
                ' 0.73 gives 2.46, then 2, so chiffre1g is shown first. For multiplication the
                ' order is random and does not change the product.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the larger value is
                ' always the dividend.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' The second row appears only if the right-hand neighbour matched. It pairs that
            ' neighbour's g value, chiffre3g, with chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third row appears only if a piece below matched. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If

                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"
                End If

            End If
            ' Rows for sides with no neighbour show "/" and their result field is disabled, so it
            ' cannot be filled in.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' The total is disabled only when the first row is the sole calculation.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of every row that is present get
            ' nombrechiffre followed by " x". Rows that are absent keep their labels unchanged.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' Second attempt, tried only when nothing matched on the right. This is the mirror case:
        ' triangle20_5 sits to the left of a placed piece, at ctrl.Left − 30, against that piece's
        ' g side.
        If trg1 = 0 Then
            '-----------------------------------pas trg1
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    '-------------------------------------------------couche jaune (droit) sur couche bleue (gauche)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same candidate filter as the first attempt: the piece must be
                            ' disabled and lie above the socle1 limit.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10-pixel window as before, but around ctrl.Left − 30.
                                ' Example: ctrl at Left 160 and triangle20_5 at Left 124 gives 124
                                ' − 130 = −6, so the piece snaps to 130.
                                If triangle20_5.Top - ctrl.Top <= 10 And triangle20_5.Top - ctrl.Top >= -10 And triangle20_5.Left - (ctrl.Left - 30) <= 10 And triangle20_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' g side, so couleur values 1 and 4 are accepted. chiffre2g
                                    ' then becomes the first-row operand.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_5.Top = ctrl.Top
                                        triangle20_5.Left = ctrl.Left - 30
                                        triangle20_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not reset by
                                        ' this method.
                                        gauche = 1
                                    Else

                                        ' Rejected before any snap, so Enabled does not need
                                        ' restoring.
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-------------------------------------------------couche jaune (gauche) sur couche rouge (droite)
            If trg2 = 1 Then
                ' After the snap, a neighbour exactly 30 pixels to the left is tested on its d
                ' side, with couleur 3 or 4 accepted. Its value goes into chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle20_5.Left - 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '-------------------------------------------------couche jaune (haut) sur couche verte (bas)
            If trg2 = 1 Then
                ' The below check is the same as in the first branch: Top + 53 at the same Left.
                ' It writes chiffre4h and trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle20_5.Top + 53 = ctrl3.Top And triangle20_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '-------------------------------------------------vérifier si autre triangle recouvert
            For h = 1 To 61
                ' Same occupancy check as in the first branch. It runs even when trg2 is 0, but
                ' then the piece has not been snapped.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then    'couleur identique
                                If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                    triangle20_5.Enabled = True
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    triangle20_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' First row: chiffre2g paired with chiffre1d, because here the placed piece lies to
            ' the right.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: chiffre2g = 9 and chiffre1d = 7 with subtraction shows 9 − 7.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If
                ' Second row: the left neighbour's chiffre3d paired with chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Third row: chiffre4h paired with chiffre1b, exactly as in the first branch.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If

                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If

                End If
                ' Same "/" filling and disabling as above, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' Multiple labels are applied as in the first branch, but keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        '-----------------------------------pas trg1 et trg2
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, tried only when neither side matched. triangle20_5 sits 53 pixels
            ' above a placed piece, and that piece's h side is tested.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    '-------------------------------------------------couche jaune en haut sur couche verte
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same candidate filter: the piece must be disabled and lie above the
                            ' socle1 limit.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Tolerance of ±10 pixels around ctrl.Top − 53. Example: ctrl at
                                ' Top 300 and triangle20_5 at Top 250 gives 250 − 300 + 53 = 3, so
                                ' the piece snaps to Top 247.
                                If triangle20_5.Top - ctrl.Top + 53 <= 10 And triangle20_5.Top - ctrl.Top + 53 >= -10 And triangle20_5.Left - ctrl.Left <= 10 And triangle20_5.Left - ctrl.Left >= -10 Then
                                    ' h side, so couleur values 2 and 4 are accepted. chiffre2h
                                    ' becomes the first-row operand.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle20_5.Top = ctrl.Top - 53
                                        triangle20_5.Left = ctrl.Left
                                        triangle20_5.Enabled = False
                                        trg3 = 1

                                    Else

                                        ' Rejected before any snap, so Enabled does not need
                                        ' restoring.
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-------------------------------------------------couche jaune (gauche) sur couche rouge (droite)
            If trg3 = 1 Then
                ' From the raised position, a neighbour exactly 30 pixels to the left is tested on
                ' its d side. A match fills chiffre3d and sets trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle20_5.Left - 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '-------------------------------------------------couche jaune (droite) sur couche bleue (gauche)
            If trg3 = 1 Then
                ' A neighbour exactly 30 pixels to the right is tested on its g side. A match
                ' fills chiffre3g and also sets trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle20_5.Left + 30 = ctrl3.Left And triangle20_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '-------------------------------------------------vérifier si autre triangle recouvert
            For h = 1 To 61
                ' Same occupancy check, undoing the drop if an odd-suffixed placed piece sits at
                ' the exact spot.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then    'couleur identique
                                If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                    triangle20_5.Enabled = True
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    triangle20_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' First row: chiffre2h paired with chiffre1b.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If

                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = ":"
                End If
                ' Second row, shown when trd3 is set: chiffre3d paired with chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If

                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If

                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = ":"
                    End If

                End If
                ' Same "/" filling and disabling for absent rows, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' Multiple labels are applied as in the other branches, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Reached only when no branch exited early. The count rises by one per accepted drop, and
        ' compteur displays it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No branch matched anything, so the piece returns to triangle20_2's position. Enabled is
        ' untouched because it was never cleared.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_5.Top = triangle20_2.Top
            triangle20_5.Left = triangle20_2.Left
        End If

    End Sub

End Class
