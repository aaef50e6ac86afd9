' Handles the release of the triangle14_3 tile on the board in Panel1. It searches the tiles
' already placed for one beside or below the drop point, snaps the tile against it, and reads the
' numbers on the edges that touch. The search runs in up to three passes: an anchor on the left,
' then an anchor on the right, then an anchor below. Each later pass runs only if the earlier ones
' found no anchor. Colour and number lookups go through shared form fields: the code sets couleur1
' or chiffre, calls couleur_triangle or chiffrage, and then reads couleur or chiffred, chiffreg
' and chiffreh. A good snap opens a calculseul window with one to three sums built from the
' touching numbers and raises the counter shown in compteur. A rejected drop sends the tile back
' to where triangle14_2 sits.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Each Exit Sub after the right-click branch first moves the tile back to triangle14_2's
    ''' position and leaves before the counter update at the end, so a rejected drop is never
    ''' counted.
    ''' </summary>
    Private Sub triangle14_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle14_3.MouseUpEvent
        ' At most one of these windows is created on a call, because the second and third passes
        ' only run when the earlier passes set no anchor flag.
        Dim calculseul11 As calculseul
        Dim calculseul22 As calculseul
        Dim calculseul33 As calculseul

        ' A right click hides this tile and shows triangle14_4 in its place. The rest of the handler
        ' does not run for this tile.
        If e.button = 2 Then
            triangle14_3.Visible = False
            triangle14_4.Visible = True
            triangle14_4.BringToFront()
            Exit Sub
        End If


        ' Only a release with button value 1 clears _mouseDown; other values go on to the snap
        ' logic with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are fields, not locals, so they are cleared here. Without this, values left
        ' by an earlier call would decide which neighbours and rows appear for this drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's own three edges, g, d and b. Each row of the
        ' exercise sets one of them against the number read from the facing edge of a neighbour.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 6

        ' First pass: looks for a placed tile that the tile was dropped against on its right side,
        ' so that this tile ends up 30 px to the right of it. Only names ending in _2, _4 or _6
        ' are tried, so triangle14_3 can never match itself as an anchor.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                ' The lookup is a linear scan. For each of the 183 candidate names (61 numbers by
                ' 3 suffixes), every control in Panel1 is visited and only the one with a matching
                ' Name is used. A name with no control simply matches nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed, because a snap below sets Enabled to
                        ' False and every scan tests for that. The anchor's Top must also be above
                        ' socle1's top by more than triangle1_1's height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the number suffix. For "triangle37_4" this gives "37_4", so couleur1
                            ' becomes "coul37_4d", the anchor's d edge, which faces this tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, so the call must come
                            ' before the colour test below.
                            couleur_triangle()

                            ' Accepts a drop within 10 px either way of the spot level with the
                            ' anchor and 30 px to its right. Example: anchor at Left 200, Top 100,
                            ' tile released at Left 236, Top 95. Then 236 - 230 = 6 and 95 - 100 =
                            ' -5, both inside the window, so the tile snaps.
                            If triangle14_3.Top - ctrl.Top <= 10 And triangle14_3.Top - ctrl.Top >= -10 And triangle14_3.Left - (ctrl.Left + 30) <= 10 And triangle14_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a d edge only colour codes 2 and 4 are accepted. Code 4
                                ' passes every edge test, while g tests take 1 and h tests take 3.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads the edge name from chiffre, and the d-edge
                                    ' number is picked up from chiffred. It is kept in chiffre2d
                                    ' to be set against this tile's g number.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap puts the tile at the exact offset because the
                                    ' neighbour and overlap scans below compare coordinates with
                                    ' strict equality, not a tolerance.
                                    triangle14_3.Top = ctrl.Top
                                    triangle14_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is what the
                                    ' neighbour scans of later drops look for.
                                    triangle14_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the tile back to triangle14_2's
                                    ' position and stops before any window opens or anything is
                                    ' counted.
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next

            Next

        Next

        ' With the tile snapped, looks for a second placed tile exactly 30 px to its right, whose
        ' g edge touches this tile. That edge's number is read into chiffre3g.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The test uses exact equality, so a tile even 1 px off is not
                                ' treated as a neighbour.
                                If triangle14_3.Left + 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                    ' A neighbour whose g edge has the wrong colour rejects the
                                    ' whole drop, even though the anchor matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the tile, so Enabled is
                                        ' restored here. Otherwise the returned tile would still
                                        ' pass the Enabled = False test in later scans.
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        triangle14_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile directly below: 53 px lower at the same Left, touching through
        ' its h edge. Its number goes to chiffre4h.
        If trg1 = 1 Then


            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a tile snapped at Top 100, Left 230 matches a placed
                                ' tile at exactly Top 153, Left 230.
                                If triangle14_3.Top + 53 = ctrl3.Top And triangle14_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        triangle14_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' Rejects the drop if a placed tile named with _1, _3 or _5 already sits at exactly the
        ' same position. This check runs whether or not an anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle14_3 from matching itself, since it is
                            ' disabled and at its own position once snapped.
                            If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                triangle14_3.Enabled = True
                                triangle14_3.Top = triangle14_2.Top
                                triangle14_3.Left = triangle14_2.Left
                                triangle14_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The window is built only after every rejection test has passed, so a rejected drop never
        ' opens a half-filled calculseul.
        If trg1 = 1 Then
            calculseul11 = New calculseul
            calculseul11.Show()
            ' operation picks the exercise type for all three rows: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division shown with ":". Any other value writes no operands or
            ' sign for the row.
            If operation = 1 Then
                calculseul11.chiffre1.Text = chiffre2d
                calculseul11.chiffre2.Text = chiffre1g
                calculseul11.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first. With chiffre2d =
                ' 4 and chiffre1g = 9 the window shows 9 - 4.
                If chiffre2d > chiffre1g Then
                    calculseul11.chiffre1.Text = chiffre2d
                    calculseul11.chiffre2.Text = chiffre1g
                Else
                    calculseul11.chiffre1.Text = chiffre1g
                    calculseul11.chiffre2.Text = chiffre2d
                End If
                calculseul11.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with equal odds. For example, Rnd = 0.7 gives 2.4 and mul = 2, which puts
                ' chiffre1g first. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculseul11.chiffre1.Text = chiffre2d
                    calculseul11.chiffre2.Text = chiffre1g
                Else
                    calculseul11.chiffre1.Text = chiffre1g
                    calculseul11.chiffre2.Text = chiffre2d
                End If
                calculseul11.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul11.chiffre1.Text = chiffre2d
                    calculseul11.chiffre2.Text = chiffre1g
                Else
                    calculseul11.chiffre1.Text = chiffre1g
                    calculseul11.chiffre2.Text = chiffre2d
                End If
                calculseul11.signe1.Text = ":"
            End If

            ' The second row exists only when a right-hand neighbour was found. It sets that
            ' neighbour's g number against this tile's d number, chiffre1d = 6.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul11.chiffre3.Text = chiffre3g
                    calculseul11.chiffre4.Text = chiffre1d
                    calculseul11.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul11.chiffre3.Text = chiffre3g
                        calculseul11.chiffre4.Text = chiffre1d
                    Else
                        calculseul11.chiffre3.Text = chiffre1d
                        calculseul11.chiffre4.Text = chiffre3g
                    End If
                    calculseul11.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own order, so the rows of one window can differ in which
                    ' operand comes first.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul11.chiffre3.Text = chiffre3g
                        calculseul11.chiffre4.Text = chiffre1d
                    Else
                        calculseul11.chiffre3.Text = chiffre1d
                        calculseul11.chiffre4.Text = chiffre3g
                    End If
                    calculseul11.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul11.chiffre3.Text = chiffre3g
                        calculseul11.chiffre4.Text = chiffre1d
                    Else
                        calculseul11.chiffre3.Text = chiffre1d
                        calculseul11.chiffre4.Text = chiffre3g
                    End If
                    calculseul11.signe2.Text = ":"
                End If
            End If

            ' The third row comes from the tile below and sets its h number against this tile's b
            ' number, chiffre1b = 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul11.chiffre5.Text = chiffre4h
                    calculseul11.chiffre6.Text = chiffre1b
                    calculseul11.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul11.chiffre5.Text = chiffre4h
                        calculseul11.chiffre6.Text = chiffre1b
                    Else
                        calculseul11.chiffre5.Text = chiffre1b
                        calculseul11.chiffre6.Text = chiffre4h
                    End If
                    calculseul11.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul11.chiffre5.Text = chiffre4h
                        calculseul11.chiffre6.Text = chiffre1b
                    Else
                        calculseul11.chiffre5.Text = chiffre1b
                        calculseul11.chiffre6.Text = chiffre4h
                    End If
                    calculseul11.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul11.chiffre5.Text = chiffre4h
                        calculseul11.chiffre6.Text = chiffre1b
                    Else
                        calculseul11.chiffre5.Text = chiffre1b
                        calculseul11.chiffre6.Text = chiffre4h
                    End If
                    calculseul11.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour still appears in the window: its operands and result are
            ' marked with "/" and its result box is disabled.
            If trd1 = 0 Then
                calculseul11.chiffre3.Text = "/"
                calculseul11.chiffre4.Text = "/"
                calculseul11.resultat2.Text = "/"

                calculseul11.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                calculseul11.chiffre5.Text = "/"
                calculseul11.chiffre6.Text = "/"
                calculseul11.resultat3.Text = "/"

                calculseul11.resultat3.Enabled = False
            End If

            ' When neither extra row exists, total is marked with "/" and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseul11.total.Text = "/"

                calculseul11.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m fields of each row that is present get
            ' nombrechiffre followed by " x". If nombrechiffre is 3 they read "3 x". The m fields
            ' of absent rows are left untouched.
            If chiffremultiple = 1 Then

                calculseul11.m1.Text = nombrechiffre & " x"
                calculseul11.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then

                    calculseul11.m3.Text = nombrechiffre & " x"
                    calculseul11.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul11.m5.Text = nombrechiffre & " x"
                    calculseul11.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If


        ' Second pass, tried only when the first found no anchor: looks for a placed tile on the
        ' tile's right. This tile snaps 30 px to the left of it, and the anchor's g edge is read
        ' into chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 gives a target Left of
                                ' 170. A release at Left 178, Top 104 is off by 8 and 4, so the
                                ' tile snaps to 170, 100.
                                If triangle14_3.Top - ctrl.Top <= 10 And triangle14_3.Top - ctrl.Top >= -10 And triangle14_3.Left - (ctrl.Left - 30) <= 10 And triangle14_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge faces this tile here, so the g colours 1
                                    ' and 4 apply.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_3.Top = ctrl.Top
                                        triangle14_3.Left = ctrl.Left - 30
                                        triangle14_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' With the anchor on the right, the side neighbour is sought 30 px to the left through
            ' its d edge, and its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This is the mirror of the first pass's Left + 30 test, with
                                    ' the same exact-equality rule.
                                    If triangle14_3.Left - 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The below-neighbour test is the same as in the first pass: 53 px lower, same Left, h
            ' edge, colour 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle14_3.Top + 53 = ctrl3.Top And triangle14_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If




            ' Same overlap rejection as in the first pass, repeated because this pass may have
            ' moved the tile.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                    triangle14_3.Enabled = True
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    triangle14_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows mirror the first pass with the sides swapped: the anchor's g number against
            ' chiffre1d, the left neighbour's d number against chiffre1g, and the tile below still
            ' against chiffre1b.
            If trg2 = 1 Then
                calculseul22 = New calculseul
                calculseul22.Show()
                If operation = 1 Then
                    calculseul22.chiffre1.Text = chiffre2g
                    calculseul22.chiffre2.Text = chiffre1d
                    calculseul22.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first order again, so with chiffre2g = 2 and chiffre1d = 6 the row
                    ' shows 6 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseul22.chiffre1.Text = chiffre2g
                        calculseul22.chiffre2.Text = chiffre1d
                    Else
                        calculseul22.chiffre1.Text = chiffre1d
                        calculseul22.chiffre2.Text = chiffre2g
                    End If
                    calculseul22.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul22.chiffre1.Text = chiffre2g
                        calculseul22.chiffre2.Text = chiffre1d
                    Else
                        calculseul22.chiffre1.Text = chiffre1d
                        calculseul22.chiffre2.Text = chiffre2g
                    End If
                    calculseul22.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul22.chiffre1.Text = chiffre2g
                        calculseul22.chiffre2.Text = chiffre1d
                    Else
                        calculseul22.chiffre1.Text = chiffre1d
                        calculseul22.chiffre2.Text = chiffre2g
                    End If
                    calculseul22.signe1.Text = ":"
                End If

                ' The second row here is driven by trd2, set only when the left neighbour matched
                ' in colour.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul22.chiffre3.Text = chiffre3d
                        calculseul22.chiffre4.Text = chiffre1g
                        calculseul22.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul22.chiffre3.Text = chiffre3d
                            calculseul22.chiffre4.Text = chiffre1g
                        Else
                            calculseul22.chiffre3.Text = chiffre1g
                            calculseul22.chiffre4.Text = chiffre3d
                        End If
                        calculseul22.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul22.chiffre3.Text = chiffre3d
                            calculseul22.chiffre4.Text = chiffre1g
                        Else
                            calculseul22.chiffre3.Text = chiffre1g
                            calculseul22.chiffre4.Text = chiffre3d
                        End If
                        calculseul22.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul22.chiffre3.Text = chiffre3d
                            calculseul22.chiffre4.Text = chiffre1g
                        Else
                            calculseul22.chiffre3.Text = chiffre1g
                            calculseul22.chiffre4.Text = chiffre3d
                        End If
                        calculseul22.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul22.chiffre5.Text = chiffre4h
                        calculseul22.chiffre6.Text = chiffre1b
                        calculseul22.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul22.chiffre5.Text = chiffre4h
                            calculseul22.chiffre6.Text = chiffre1b
                        Else
                            calculseul22.chiffre5.Text = chiffre1b
                            calculseul22.chiffre6.Text = chiffre4h
                        End If
                        calculseul22.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul22.chiffre5.Text = chiffre4h
                            calculseul22.chiffre6.Text = chiffre1b
                        Else
                            calculseul22.chiffre5.Text = chiffre1b
                            calculseul22.chiffre6.Text = chiffre4h
                        End If
                        calculseul22.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul22.chiffre5.Text = chiffre4h
                            calculseul22.chiffre6.Text = chiffre1b
                        Else
                            calculseul22.chiffre5.Text = chiffre1b
                            calculseul22.chiffre6.Text = chiffre4h
                        End If
                        calculseul22.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are marked with "/" and disabled exactly as in the first pass's
                ' window.
                If trd2 = 0 Then
                    calculseul22.chiffre3.Text = "/"
                    calculseul22.chiffre4.Text = "/"
                    calculseul22.resultat2.Text = "/"

                    calculseul22.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calculseul22.chiffre5.Text = "/"
                    calculseul22.chiffre6.Text = "/"
                    calculseul22.resultat3.Text = "/"

                    calculseul22.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul22.total.Text = "/"

                    calculseul22.total.Enabled = False
                End If

                ' The m fields follow the same rule as the first pass, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then

                    calculseul22.m1.Text = nombrechiffre & " x"
                    calculseul22.m2.Text = nombrechiffre & " x"


                    If trd2 = 1 Then

                        calculseul22.m3.Text = nombrechiffre & " x"
                        calculseul22.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculseul22.m5.Text = nombrechiffre & " x"
                        calculseul22.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If


        ' Third pass, tried only when neither side gave an anchor: looks for a placed tile below
        ' the drop point. This tile snaps 53 px above it, and the anchor's h edge is read into
        ' chiffre2h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: anchor at Top 300, Left 120, tile released at Top 250,
                                ' Left 125. Then 250 - 300 + 53 = 3 and 125 - 120 = 5 are both
                                ' within 10, so the tile snaps to Top 247, Left 120.
                                If triangle14_3.Top - ctrl.Top + 53 <= 10 And triangle14_3.Top - ctrl.Top + 53 >= -10 And triangle14_3.Left - ctrl.Left <= 10 And triangle14_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle14_3.Top = ctrl.Top - 53
                                        triangle14_3.Left = ctrl.Left
                                        triangle14_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next

                Next

            Next

            ' The left side neighbour is sought 30 px over through its d edge and stored in
            ' chiffre3d. In this pass, side neighbours are recorded in trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_3.Left - 30 = ctrl2.Left And triangle14_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right side is tried too, 30 px over through the g edge with colour 1 or 4. A
            ' match also sets trd3, and a wrong colour on either side rejects the drop.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_3.Left + 30 = ctrl3.Left And triangle14_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap rejection as in the other passes, run after this pass's snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_3.Top = ctrl4.Top And triangle14_3.Left = ctrl4.Left And ctrl4.Name <> "triangle14_3" Then
                                    triangle14_3.Enabled = True
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    triangle14_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window pairs the lower anchor's h number with chiffre1b in the first row. The
            ' second row, driven by trd3, sets chiffre3d against chiffre1g.
            If trg3 = 1 Then
                calculseul33 = New calculseul
                calculseul33.Show()
                If operation = 1 Then
                    calculseul33.chiffre1.Text = chiffre2h
                    calculseul33.chiffre2.Text = chiffre1b
                    calculseul33.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul33.chiffre1.Text = chiffre2h
                        calculseul33.chiffre2.Text = chiffre1b
                    Else
                        calculseul33.chiffre1.Text = chiffre1b
                        calculseul33.chiffre2.Text = chiffre2h
                    End If
                    calculseul33.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul33.chiffre1.Text = chiffre2h
                        calculseul33.chiffre2.Text = chiffre1b
                    Else
                        calculseul33.chiffre1.Text = chiffre1b
                        calculseul33.chiffre2.Text = chiffre2h
                    End If
                    calculseul33.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul33.chiffre1.Text = chiffre2h
                        calculseul33.chiffre2.Text = chiffre1b
                    Else
                        calculseul33.chiffre1.Text = chiffre1b
                        calculseul33.chiffre2.Text = chiffre2h
                    End If
                    calculseul33.signe1.Text = ":"
                End If

                ' The order rules per operation are the same as in the other windows.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul33.chiffre3.Text = chiffre3d
                        calculseul33.chiffre4.Text = chiffre1g
                        calculseul33.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If
                        calculseul33.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If
                        calculseul33.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If
                        calculseul33.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul33.chiffre5.Text = chiffre4h
                        calculseul33.chiffre6.Text = chiffre1b
                        calculseul33.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul33.chiffre5.Text = chiffre4h
                            calculseul33.chiffre6.Text = chiffre1b
                        Else
                            calculseul33.chiffre5.Text = chiffre1b
                            calculseul33.chiffre6.Text = chiffre4h
                        End If
                        calculseul33.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul33.chiffre5.Text = chiffre4h
                            calculseul33.chiffre6.Text = chiffre1b
                        Else
                            calculseul33.chiffre5.Text = chiffre1b
                            calculseul33.chiffre6.Text = chiffre4h
                        End If
                        calculseul33.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul33.chiffre5.Text = chiffre4h
                            calculseul33.chiffre6.Text = chiffre1b
                        Else
                            calculseul33.chiffre5.Text = chiffre1b
                            calculseul33.chiffre6.Text = chiffre4h
                        End If
                        calculseul33.signe3.Text = ":"
                    End If
                End If

                ' Missing rows get the same "/" marking and disabled result boxes as in the other
                ' windows.
                If trd3 = 0 Then
                    calculseul33.chiffre3.Text = "/"
                    calculseul33.chiffre4.Text = "/"
                    calculseul33.resultat2.Text = "/"

                    calculseul33.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calculseul33.chiffre5.Text = "/"
                    calculseul33.chiffre6.Text = "/"
                    calculseul33.resultat3.Text = "/"

                    calculseul33.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul33.total.Text = "/"

                    calculseul33.total.Enabled = False
                End If

                ' Same m-field rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then

                    calculseul33.m1.Text = nombrechiffre & " x"
                    calculseul33.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then

                        calculseul33.m3.Text = nombrechiffre & " x"
                        calculseul33.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculseul33.m5.Text = nombrechiffre & " x"
                        calculseul33.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' A good snap in any pass adds one to compteurtriangle and shows it in compteur, so 5
        ' becomes 6. The Exit Sub paths never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no pass found an anchor, for instance after a drop far from every placed tile, the
        ' tile returns to triangle14_2's position and Enabled is not changed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_3.Top = triangle14_2.Top
            triangle14_3.Left = triangle14_2.Left
        End If

    End Sub

End Class
