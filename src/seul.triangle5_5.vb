' Handles the mouse-button release on the triangle5_5 tile in Panel1. It decides whether the tile
' snaps against a tile already placed there and, if it does, opens a calculseul form filled with
' pairs of numbers. Three placements are tried in order: to the right of a placed tile, to its
' left, then above it. Each later attempt runs only when the earlier ones found no snap. After a
' snap, every other touching edge must carry an accepted couleur code, and any mismatch or overlap
' sends the tile back to triangle5_2's position. Form-level state (the tr* flags, chiffre* values,
' couleur, operation, chiffremultiple, nombrechiffre, compteurtriangle) carries results between
' the scan loops, couleur_triangle, chiffrage and the new form.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


#Region " Code généré par le Concepteur Windows Form "

    ''' <summary>
    ''' Runs on every button release over the tile. Each rejection path leaves through Exit Sub,
    ''' which skips both the form and the counter update at the end.
    ''' </summary>
    Private Sub triangle5_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_5.MouseUpEvent
        ' There is one form variable per placement case. The second case runs only when trg1 is 0
        ' and the third only when trg1 and trg2 are both 0, so at most one of these forms is
        ' created and shown per release.
        Dim calc, calcg, calcd As calculseul

        ' A right-button release swaps this tile for triangle5_6 and brings it to the front. The
        ' placement checks below do not run for triangle5_5 afterwards.
        If e.button = 2 Then
            triangle5_5.Visible = False
            triangle5_6.Visible = True
            triangle5_6.BringToFront()
            Exit Sub

        End If

        ' Only a left-button release clears _mouseDown. Other non-right buttons leave it unchanged
        ' but still go through every placement check below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' The tr* flags are not declared in this method, so they keep their values between
        ' releases. Zeroing all nine first makes each release judge the placement afresh. trg*
        ' marks the main snap of each case, trd* a second horizontal partner and trh* a partner
        ' found 53 px lower.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values are this tile's side of each calculation. In the forms below,
        ' chiffre1g is paired with a partner's d value, chiffre1d with a g value and chiffre1b
        ' with an h value.
        chiffre1g = 6
        chiffre1d = 7
        chiffre1b = 8


        ' Scans the names triangle1_2 to triangle61_6, even suffixes only, which is 183 names. For
        ' each name it walks all Panel1 controls to find the one with that name; a name with no
        ' matching control is simply skipped.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2

                ' For a = 12 and b = 4 this gives "triangle12_4". Mid from character 9 drops the
                ' eight letters of "triangle" and keeps "12_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A tile counts as placed only when it is disabled and its top lies above
                        ' socle1.Top minus one triangle1_1 height. Any tile whose top is at or
                        ' below that line is left out of the snap test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height _
                                Then


                            ' With "triangle12_4" this builds "coul12_4d". The d entry is the one
                            ' checked when triangle5_5 lands to the right of the tile.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is tested right after this call, so the test below depends
                            ' on couleur_triangle having run for the current couleur1.
                            Call couleur_triangle()


                            ' The snap window is ±10 px around the spot 30 px right of the placed
                            ' tile, at the same top. Example: a tile at Left 100, Top 200 and a
                            ' release at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5.
                            ' Both are inside the window, so the tile snaps to Left 130, Top 200.
                            If triangle5_5.Top - ctrl.Top <= 10 And triangle5_5.Top - ctrl.Top >= -10 And triangle5_5.Left - (ctrl.Left + 30) <= 10 And triangle5_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Codes 3 or 4 accept this edge, and any other code rejects the
                                ' drop. Every edge test in this handler accepts code 4 alongside
                                ' one side-specific code (1 for g, 2 for h, 3 for d).
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffred is copied as soon as chiffrage has run on this
                                    ' name, so chiffre2d holds whatever chiffred is at that
                                    ' moment.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Moving to the exact snap spot makes the later exact-equality
                                    ' tests (Left + 30, Left - 30, Top + 53) line up with other
                                    ' placed tiles.
                                    triangle5_5.Top = ctrl.Top
                                    triangle5_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same Enabled =
                                    ' False test applied to every other tile. The failure branches
                                    ' further down re-enable it before sending it back.
                                    triangle5_5.Enabled = False

                                    ' The scan does not stop at a match. Later placed tiles are
                                    ' compared against the new, snapped position.
                                    trg1 = 1

                                Else
                                    ' On a color mismatch the tile goes back to triangle5_2's
                                    ' position and the handler ends. It has not been disabled in
                                    ' this branch, so its Enabled state is unchanged.
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs only after a right-of snap. It looks for a second placed tile exactly 30 px further
        ' right at the same top, using exact equality because triangle5_5 now has snapped
        ' coordinates.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Here the partner's g entry is read, and codes 1 or 4 are
                                ' accepted.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()

                                If triangle5_5.Left + 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre3g feeds the second row of the form, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The snap has already disabled the tile at this point, so
                                        ' this branch re-enables it while returning it to
                                        ' triangle5_2's position.
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        triangle5_5.Enabled = True

                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile directly below triangle5_5. Its h entry must carry code 2 or 4,
        ' and chiffre4h then feeds the third row with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                ' The tile below must sit exactly 53 px lower at the same left;
                                ' for example, triangle5_5 at Top 200 matches a tile at Top 253.
                                If triangle5_5.Top + 53 = ctrl3.Top And triangle5_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        triangle5_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over the odd-suffix names triangleN_1, _3 and _5. If any disabled one sits
        ' at exactly the same Left and Top, the drop is undone. triangle5_5 falls in this name
        ' range and was just disabled at that spot, so it is excluded by name.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And Not (ctrl4.Name = "triangle5_5") Then
                                triangle5_5.Enabled = True
                                triangle5_5.Top = triangle5_2.Top
                                triangle5_5.Left = triangle5_2.Left
                                triangle5_5.Enabled = True
                                ' Exiting here skips the form and the counter, even though trg1
                                ' and the partner flags may already be 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful right-of snap creates and shows a calculseul form. At the same time Timer2
        ' is started and valide.Text is set to "1".
        If trg1 = 1 Then

            calc = New calculseul()
            calc.Show()

            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign for every row: 1 adds, 2 subtracts, 3 multiplies and 4
            ' divides. With any other value, the row's numbers and sign are not written by this
            ' code.
            If operation = 1 Then
                calc.chiffre1.Text = CStr(chiffre2d)
                calc.chiffre2.Text = CStr(chiffre1g)
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, so the difference is not negative. For
                ' example, chiffre2d = 3 against chiffre1g = 6 shows 6 - 3. Equal values take the
                ' Else branch, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = CStr(chiffre2d)
                    calc.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc.chiffre1.Text = CStr(chiffre1g)
                    calc.chiffre2.Text = CStr(chiffre2d)
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with even odds.
                ' Randomize reseeds from the system timer before each draw. The operand order is
                ' random, and the product is the same either way.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = CStr(chiffre2d)
                    calc.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc.chiffre1.Text = CStr(chiffre1g)
                    calc.chiffre2.Text = CStr(chiffre2d)
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first; 2 and 8 show as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = CStr(chiffre2d)
                    calc.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc.chiffre1.Text = CStr(chiffre1g)
                    calc.chiffre2.Text = CStr(chiffre2d)
                End If
                calc.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand partner was found. It pairs
            ' chiffre3g with chiffre1d under the same per-operation ordering rules as the first
            ' row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = CStr(chiffre3g)
                    calc.chiffre4.Text = CStr(chiffre1d)
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = CStr(chiffre3g)
                        calc.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc.chiffre3.Text = CStr(chiffre1d)
                        calc.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = CStr(chiffre3g)
                        calc.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc.chiffre3.Text = CStr(chiffre1d)
                        calc.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = CStr(chiffre3g)
                        calc.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc.chiffre3.Text = CStr(chiffre1d)
                        calc.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc.signe2.Text = ":"
                End If
            End If

            ' The third row pairs chiffre4h from the tile below with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = CStr(chiffre4h)
                    calc.chiffre6.Text = CStr(chiffre1b)
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = CStr(chiffre4h)
                        calc.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre5.Text = CStr(chiffre1b)
                        calc.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = CStr(chiffre4h)
                        calc.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre5.Text = CStr(chiffre1b)
                        calc.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = CStr(chiffre4h)
                        calc.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre5.Text = CStr(chiffre1b)
                        calc.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc.signe3.Text = ":"
                End If
            End If

            ' Rows with no partner tile show "/" in both operands and in the result box, which is
            ' then disabled so it takes no input.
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

            ' The total box is disabled only when both extra rows are missing, leaving the first
            ' row as the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand labels show nombrechiffre
            ' followed by " x", so nombrechiffre = 3 shows "3 x". The first row is always filled
            ' inside this branch.
            If chiffremultiple = 1 Then
                calc.m1.Text = CStr(nombrechiffre) + " x"
                calc.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calc.m3.Text = CStr(nombrechiffre) + " x"
                    calc.m4.Text = CStr(nombrechiffre) + " x"
                End If

                If trh1 = 1 Then
                    calc.m5.Text = CStr(nombrechiffre) + " x"
                    calc.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If

        ' Second placement case, tried only when no right-of snap happened: triangle5_5 snaps 30
        ' px left of a placed tile. Example: a tile at Left 100 gives a target Left of 70. A
        ' release at Left 62 (difference -8) snaps; one at Left 58 (difference -12) does not.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height _
                                    Then

                                ' This case reads the placed tile's g entry and accepts codes 1 or
                                ' 4.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()

                                If triangle5_5.Top - ctrl.Top <= 10 And triangle5_5.Top - ctrl.Top >= -10 And triangle5_5.Left - (ctrl.Left - 30) <= 10 And triangle5_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle5_5.Top = ctrl.Top
                                        triangle5_5.Left = ctrl.Left - 30
                                        triangle5_5.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 records that the left-of case was taken. This
                                        ' handler never resets it.
                                        gauche = 1
                                    Else
                                        ' As in the first case, a mismatch here happens before the
                                        ' tile is disabled, so it only returns to triangle5_2's
                                        ' position.
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a left-of snap, this looks for another placed tile exactly 30 px further left.
            ' It reads that tile's d entry (codes 3 or 4) into chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    If triangle5_5.Left - 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same below-partner test as the first case: 53 px lower, h entry, codes 2
            ' or 4, storing into chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle5_5.Top + 53 = ctrl3.Top And triangle5_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard runs again, now for the snapped left-of position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And Not (ctrl4.Name = "triangle5_5") Then
                                    triangle5_5.Enabled = True
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    triangle5_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcg is filled like the first form, but mirrored: row one pairs chiffre2g with
            ' chiffre1d, and row two pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then

                calcg = New calculseul()
                calcg.Show()


                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcg.chiffre1.Text = CStr(chiffre2g)
                    calcg.chiffre2.Text = CStr(chiffre1d)
                    calcg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcg.chiffre1.Text = CStr(chiffre2g)
                        calcg.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcg.chiffre1.Text = CStr(chiffre1d)
                        calcg.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcg.chiffre1.Text = CStr(chiffre2g)
                        calcg.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcg.chiffre1.Text = CStr(chiffre1d)
                        calcg.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcg.chiffre1.Text = CStr(chiffre2g)
                        calcg.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcg.chiffre1.Text = CStr(chiffre1d)
                        calcg.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcg.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcg.chiffre3.Text = CStr(chiffre3d)
                        calcg.chiffre4.Text = CStr(chiffre1g)
                        calcg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcg.chiffre3.Text = CStr(chiffre3d)
                            calcg.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcg.chiffre3.Text = CStr(chiffre1g)
                            calcg.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcg.chiffre3.Text = CStr(chiffre3d)
                            calcg.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcg.chiffre3.Text = CStr(chiffre1g)
                            calcg.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcg.chiffre3.Text = CStr(chiffre3d)
                            calcg.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcg.chiffre3.Text = CStr(chiffre1g)
                            calcg.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcg.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcg.chiffre5.Text = CStr(chiffre4h)
                        calcg.chiffre6.Text = CStr(chiffre1b)
                        calcg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcg.chiffre5.Text = CStr(chiffre4h)
                            calcg.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcg.chiffre5.Text = CStr(chiffre1b)
                            calcg.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcg.chiffre5.Text = CStr(chiffre4h)
                            calcg.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcg.chiffre5.Text = CStr(chiffre1b)
                            calcg.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcg.chiffre5.Text = CStr(chiffre4h)
                            calcg.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcg.chiffre5.Text = CStr(chiffre1b)
                            calcg.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcg.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then
                    calcg.chiffre3.Text = "/"
                    calcg.chiffre4.Text = "/"
                    calcg.resultat2.Text = "/"
                    calcg.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcg.chiffre5.Text = "/"
                    calcg.chiffre6.Text = "/"
                    calcg.resultat3.Text = "/"
                    calcg.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcg.total.Text = "/"
                    calcg.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcg.m1.Text = CStr(nombrechiffre) + " x"
                    calcg.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcg.m3.Text = CStr(nombrechiffre) + " x"
                        calcg.m4.Text = CStr(nombrechiffre) + " x"
                    End If

                    If trh2 = 1 Then
                        calcg.m5.Text = CStr(nombrechiffre) + " x"
                        calcg.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' Third case, tried only when neither horizontal snap happened: triangle5_5 snaps directly
        ' above a placed tile. The vertical test uses Top - ctrl.Top + 53, so a tile at Top 300
        ' targets Top 247. A release at Top 250 gives 3 and snaps, provided Left is within ±10 px
        ' of the tile's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height _
                                    Then

                                ' Here the tile below is read through its h entry, and codes 2 or
                                ' 4 are accepted.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()

                                If triangle5_5.Top - ctrl.Top + 53 <= 10 And triangle5_5.Top - ctrl.Top + 53 >= -10 And triangle5_5.Left - ctrl.Left <= 10 And triangle5_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top = ctrl.Top - 53 places triangle5_5 flush above the
                                        ' tile at the same Left, and disabling it marks it as
                                        ' placed.
                                        triangle5_5.Top = ctrl.Top - 53
                                        triangle5_5.Left = ctrl.Left
                                        triangle5_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Checks for a placed tile exactly 30 px to the left at the same top. It reads the d
            ' entry (codes 3 or 4) into chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    If triangle5_5.Left - 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Checks for a placed tile exactly 30 px to the right, reading its g entry with codes
            ' 1 or 4. This also sets trd3, so a partner on either side turns on the second row.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle5_5.Left + 30 = ctrl3.Left And triangle5_5.Top = ctrl3.Top Then


                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard runs once more for the position above the placed tile.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And Not (ctrl4.Name = "triangle5_5") Then
                                    triangle5_5.Enabled = True
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    triangle5_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' calcd's first row pairs chiffre2h from the tile below with chiffre1b, using the same
            ' ordering and random-order rules as the other forms.
            If trg3 = 1 Then

                calcd = New calculseul()
                calcd.Show()

                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    calcd.chiffre1.Text = CStr(chiffre2h)
                    calcd.chiffre2.Text = CStr(chiffre1b)
                    calcd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcd.chiffre1.Text = CStr(chiffre2h)
                        calcd.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcd.chiffre1.Text = CStr(chiffre1b)
                        calcd.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcd.chiffre1.Text = CStr(chiffre2h)
                        calcd.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcd.chiffre1.Text = CStr(chiffre1b)
                        calcd.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcd.chiffre1.Text = CStr(chiffre2h)
                        calcd.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcd.chiffre1.Text = CStr(chiffre1b)
                        calcd.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcd.signe1.Text = ":"
                End If

                ' When trd3 is 1, the second row is built from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcd.chiffre3.Text = CStr(chiffre3d)
                        calcd.chiffre4.Text = CStr(chiffre1g)
                        calcd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcd.chiffre3.Text = CStr(chiffre3d)
                            calcd.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcd.chiffre3.Text = CStr(chiffre1g)
                            calcd.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcd.chiffre3.Text = CStr(chiffre3d)
                            calcd.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcd.chiffre3.Text = CStr(chiffre1g)
                            calcd.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcd.chiffre3.Text = CStr(chiffre3d)
                            calcd.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcd.chiffre3.Text = CStr(chiffre1g)
                            calcd.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcd.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcd.chiffre5.Text = CStr(chiffre4h)
                        calcd.chiffre6.Text = CStr(chiffre1b)
                        calcd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcd.chiffre5.Text = CStr(chiffre4h)
                            calcd.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcd.chiffre5.Text = CStr(chiffre1b)
                            calcd.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcd.chiffre5.Text = CStr(chiffre4h)
                            calcd.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcd.chiffre5.Text = CStr(chiffre1b)
                            calcd.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcd.chiffre5.Text = CStr(chiffre4h)
                            calcd.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcd.chiffre5.Text = CStr(chiffre1b)
                            calcd.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcd.signe3.Text = ":"
                    End If
                End If

                ' The same "/" placeholders and disabled boxes mark rows that have no partner.
                If trd3 = 0 Then
                    calcd.chiffre3.Text = "/"
                    calcd.chiffre4.Text = "/"
                    calcd.resultat2.Text = "/"
                    calcd.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcd.chiffre5.Text = "/"
                    calcd.chiffre6.Text = "/"
                    calcd.resultat3.Text = "/"
                    calcd.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcd.total.Text = "/"
                    calcd.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcd.m1.Text = CStr(nombrechiffre) + " x"
                    calcd.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcd.m3.Text = CStr(nombrechiffre) + " x"
                        calcd.m4.Text = CStr(nombrechiffre) + " x"
                    End If

                    If trh3 = 1 Then
                        calcd.m5.Text = CStr(nombrechiffre) + " x"
                        calcd.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If

        End If

        ' When no case snapped, the tile returns to triangle5_2's position and its Enabled state
        ' is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_5.Top = triangle5_2.Top
            triangle5_5.Left = triangle5_2.Left
        End If

        ' Reached only when no Exit Sub fired, so the count grows by one per accepted placement.
        ' For example, compteurtriangle 4 becomes 5 and compteur shows "5".
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
    End Sub

#End Region

End Class
