' Handles the mouse release on the movable piece triangle51_2 inside Panel1: a right click swaps
' it for triangle51_3, and any other button tries to snap it against a piece already placed. It
' tries three placements in turn: to the right of a placed piece, to its left, then below it. Each
' test reads the touching side's colour code through couleur_triangle and that side's number
' through chiffrage, both driven by the shared names couleur1 and chiffre. Once a first contact
' holds, it looks for placed neighbours on the other sides and for an even-suffixed piece already
' at the same spot. A valid drop opens one calculseul window with an operation per touching side,
' enables Timer2 and bumps the counter; a bad colour or an overlap puts the piece back on
' triangle51_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only codes 2 and 1 of e.button get special handling; any button other than 2, including one
    ''' not equal to 1, still goes through every placement test below.
    ''' </summary>
    Private Sub triangle51_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_2.MouseUpEvent
        ' One window per placement attempt, but at most one is ever created in a call, because the
        ' second and third attempts run only when the earlier contact flags are still 0.
        Dim fenetre1 As calculseul
        Dim fenetre2 As calculseul
        Dim fenetre3 As calculseul

        ' The right button hides this piece and shows triangle51_3 in front of it. The placement
        ' checks below do not run on triangle51_2.
        If e.button = 2 Then 'click droit
            triangle51_2.Visible = False
            triangle51_3.Visible = True
            triangle51_3.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown; the placement logic that follows does not depend
        ' on which button reached this point.
        If e.button = 1 Then 'click gauche
            _mouseDown = False
        End If

        ' trgN records that attempt N found its first contact, and trdN and trhN record the second
        ' and third touching neighbours for that attempt. All nine are reset on every release so
        ' values from a previous drop cannot decide which rows of the window get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These three values are this piece's own numbers on its g, d and h sides; every operation
        ' row pairs one of them with the number read from the neighbour's touching side.
        chiffre1g = 4 'Double pour format 4/5 grand socle
        chiffre1d = 5 'Double pour taille moyen triangle
        chiffre1h = 1 'Simple pour petit format

        ' The outer loop runs a from 1 to 61. The inner loop starts b at 1 and adds 2 until b
        ' passes 5, so b takes 1, 3 and 5. Only names with an odd second number, triangle1_1
        ' through triangle61_5, are candidates here.
        a = 1 'Alvatra grand format enfant d  gauche
        Do
            b = 1
            Do
                ' For example, a = 12 and b = 3 build the name "triangle12_3".
                triangle = "triangle" & a & "_" & b
                ' The whole control collection is walked once per candidate name, so each of the
                ' 183 names costs a full pass over Panel1.Controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, the same state this handler
                        ' gives triangle51_2 once it snaps. The height test only accepts drops
                        ' whose Top is more than one piece height above the base. For example,
                        ' socle1.Top = 500 and triangle1_1.Height = 53 require a Top below 447.
                        If ctrl.Enabled = False And triangle51_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the eight letters "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d", the d
                            ' side of the candidate. couleur_triangle is called right away so
                            ' couleur holds that side's code before it is tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 px, in both directions, of the spot 30
                            ' px right of the candidate. For example, a candidate at Left 200, Top
                            ' 100 and a piece at Left 236, Top 95 give 236 - 230 = 6 and 95 - 100
                            ' = -5, both in range, so it matches.
                            If triangle51_2.Top - ctrl.Top <= 10 And triangle51_2.Top - ctrl.Top >= -10 And triangle51_2.Left - (ctrl.Left + 30) <= 10 And triangle51_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a d side only colour codes 1 and 4 are accepted; any other
                                ' code rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name now in chiffre, and the number for
                                    ' a "d" name is read back from chiffred on the next line.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters: the neighbour and
                                    ' overlap checks below compare positions with =, not with the
                                    ' 10 px tolerance, so an unsnapped piece would never match
                                    ' them.
                                    triangle51_2.Top = ctrl.Top
                                    triangle51_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The scan does not stop
                                    ' on a match, so a later candidate that also fits the
                                    ' tolerance around the new position would overwrite chiffre2d
                                    ' and the position again.
                                    triangle51_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' This rejection happens before the piece is disabled, so no
                                    ' Enabled reset is needed. Exiting here also skips the window
                                    ' and the counter update.
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                b = b + 2
            Loop Until b > 5
            a = a + 1
        Loop Until a > 61


        ' With the piece snapped, this looks for a placed piece exactly 30 px to its right on the
        ' same row. That neighbour's g side touches this piece's d side, and its number later
        ' pairs with chiffre1d.
        If trg1 = 1 Then
            c = 1
            Do
                d = 1
                Do
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix "g" makes couleur_triangle and chiffrage work on the
                                ' neighbour's left-hand side, the one facing this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the first contact snapped the
                                ' piece; a neighbour that is 1 px off is simply ignored, not
                                ' rejected.
                                If triangle51_2.Left + 30 = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then
                                    ' On a g side only codes 3 and 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' at this stage must re-enable it as well as move it back.
                                        ' trg1 stays 1, but the exit skips the window and the
                                        ' counter.
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If 'Afficher couleurs

                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop Until d > 5
                c = c + 1
            Loop Until c > 61
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        If trg1 = 1 Then
            ' Third side: a placed piece directly above, whose Top is exactly 53 px less with the
            ' same Left. Its b side touches this piece and pairs with chiffre1h.
            f = 1
            Do
                g = 1
                Do
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 px is the vertical step between rows, just as 30 px is the
                                ' horizontal step between neighbours on a row.
                                If triangle51_2.Top - 53 = ctrl3.Top And triangle51_2.Left = ctrl3.Left Then
                                    ' Any b-side code from 1 to 4 is accepted; only other values
                                    ' reject the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        triangle51_2.Enabled = True
                                        Exit Sub
                                    End If 'Afficher couleurs
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop Until g > 5
                f = f + 1
            Loop Until f > 61

        End If
        ' This overlap check runs whether or not trg1 was set. The i loop goes 2, 4, 6, so it
        ' covers the even-suffixed names triangle1_2 to triangle61_6, which include triangle51_2
        ' itself; the name test excludes it.
        h = 1
        Do
            i = 2
            Do
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A disabled even-suffixed piece at exactly the same Top and Left
                            ' means the spot is already taken by another piece of this kind.
                            If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then

                                ' An occupied spot sends the piece back and exits before any
                                ' window or counter change, even after a successful snap.
                                triangle51_2.Enabled = True
                                triangle51_2.Top = triangle51_1.Top
                                triangle51_2.Left = triangle51_1.Left
                                triangle51_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop Until i > 6
            h = h + 1
        Loop Until h > 61


        ' Builds the exercise window for a drop to the right of a placed piece. Row 1 always
        ' exists here and pairs the neighbour's d value, chiffre2d, with this piece's g value,
        ' chiffre1g.
        If trg1 = 1 Then
            fenetre1 = New calculseul
            fenetre1.Show()
            ' Timer2 and valide are set the same way in all three attempts whenever a window
            ' opens.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the arithmetic, shown by the sign text: 1 gives "+", 2 "-", 3 "x"
            ' and 4 ":". Any other value leaves row 1's operands and sign unset.
            If operation = 1 Then
                fenetre1.chiffre1.Text = chiffre2d
                fenetre1.chiffre2.Text = chiffre1g
                fenetre1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. For example, chiffre2d = 3 and
                ' chiffre1g = 4 show 4 - 3. Equal values take the Else branch and put chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2 with equal odds, which picks the operand order at
                ' random for multiplication.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour was found. It pairs that neighbour's g
            ' value, chiffre3g, with this piece's d value, chiffre1d, under the same per-operation
            ' ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre3.Text = chiffre3g
                    fenetre1.chiffre4.Text = chiffre1d
                    fenetre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value, chiffre4b, with this piece's h value,
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre5.Text = chiffre4b
                    fenetre1.chiffre6.Text = chiffre1h
                    fenetre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = ":"
                End If
            End If
            ' A side with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled so nothing is entered there.
            If trd1 = 0 Then
                fenetre1.chiffre3.Text = "/"
                fenetre1.chiffre4.Text = "/"
                fenetre1.resultat2.Text = "/"
                fenetre1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre1.chiffre5.Text = "/"
                fenetre1.chiffre6.Text = "/"
                fenetre1.resultat3.Text = "/"
                fenetre1.resultat3.Enabled = False
            End If
            ' The total is shown as "/" and disabled only when both extra rows are missing; with
            ' one extra row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                fenetre1.total.Text = "/"
                fenetre1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row is prefixed with
            ' nombrechiffre and " x". For example, nombrechiffre = 3 gives "3 x". Labels of
            ' missing rows are left as they are.
            If chiffremultiple = 1 Then
                fenetre1.m1.Text = nombrechiffre & " " & "x"
                fenetre1.m2.Text = nombrechiffre & " " & "x"

                If trd1 = 1 Then
                    fenetre1.m3.Text = nombrechiffre & " " & "x"
                    fenetre1.m4.Text = nombrechiffre & " " & "x"

                End If
                If trh1 = 1 Then
                    fenetre1.m5.Text = nombrechiffre & " " & "x"
                    fenetre1.m6.Text = nombrechiffre & " " & "x"

                End If
            End If
        End If


        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If trg1 = 0 Then
            ' Second attempt, reached only when no placed piece was in range for the right-hand
            ' snap. Here the piece is tested against the spot 30 px to the left of each placed
            ' odd-suffixed piece.
            a = 1 'Alvatra grand format enfant d  gauche
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_2.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The piece now touches the candidate's left-hand side, so the g
                                ' side's colour is read.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a candidate at Left 200 sets the target Left to
                                ' 170, so any Left from 160 to 180 matches, with Top within 10 px
                                ' of the candidate's.
                                If triangle51_2.Top - ctrl.Top <= 10 And triangle51_2.Top - ctrl.Top >= -10 And triangle51_2.Left - (ctrl.Left - 30) <= 10 And triangle51_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' As in the first attempt, a g side accepts only codes 3 and
                                    ' 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_2.Top = ctrl.Top
                                        triangle51_2.Left = ctrl.Left - 30
                                        triangle51_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        ' The piece is not yet disabled here, so moving it back is
                                        ' enough.
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61

            ' The next neighbour sits 30 px further left on the same row. Its d side faces this
            ' piece and must carry code 1 or 4; its number pairs with chiffre1g.
            If trg2 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_2.Left - 30 = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A wrong d colour undoes the snap, including the
                                            ' disable done at the snap.
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If trg2 = 1 Then
                ' The upper neighbour is tested exactly as in the first attempt, but the result
                ' goes into trh2; chiffre4b is the same shared field that attempt would have used.
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle51_2.Top - 53 = ctrl3.Top And triangle51_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If

            ' The overlap check is repeated because this attempt moved the piece after the earlier
            ' check ran at its old position.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then

                                    triangle51_2.Enabled = True
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    triangle51_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61


            ' Window for a drop to the left of a placed piece. Row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h, each with the same ordering rules as the first window.
            If trg2 = 1 Then
                fenetre2 = New calculseul
                fenetre2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 6 and chiffre1d = 5 show 6 - 5, while equal values
                    ' put chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = ":"
                End If
                ' Row 2 exists only if a left neighbour was found, shown by trd2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 exists only if an upper neighbour was found, shown by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4b
                        fenetre2.chiffre6.Text = chiffre1h
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled just as in the first window, so the total
                ' is disabled only when neither extra side touches.
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule: rows 2 and 3 get them only when
                ' those sides were matched.
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " " & "x"
                    fenetre2.m2.Text = nombrechiffre & " " & "x"

                    If trd2 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " " & "x"
                        fenetre2.m4.Text = nombrechiffre & " " & "x"

                    End If
                    If trh2 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " " & "x"
                        fenetre2.m6.Text = nombrechiffre & " " & "x"

                    End If
                End If
            End If
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, reached only when neither side placement found a contact. The piece
            ' is tested against the spot one row, 53 px, below each placed odd-suffixed piece.
            a = 1 'Alvatra grand format enfant d  gauche
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_2.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The candidate's b side is the one facing the piece underneath
                                ' it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a candidate at Top 100, Left 200 and a piece at Top
                                ' 158, Left 195 give 158 - 100 - 53 = 5 and 195 - 200 = -5, both
                                ' within 10, so the piece snaps to Top 153, Left 200.
                                If triangle51_2.Top - ctrl.Top - 53 <= 10 And triangle51_2.Top - ctrl.Top - 53 >= -10 And (triangle51_2.Left - ctrl.Left <= 10 And triangle51_2.Left - ctrl.Left >= -10) Then
                                    ' Any b-side code from 1 to 4 accepts the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle51_2.Top = ctrl.Top + 53
                                        triangle51_2.Left = ctrl.Left
                                        triangle51_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' The piece is still enabled at this point, so only its
                                        ' position is restored.
                                        triangle51_2.Top = triangle51_1.Top
                                        triangle51_2.Left = triangle51_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61


            ' After snapping below, a left neighbour 30 px away on the same row is looked for; its
            ' d side must carry code 1 or 4, and its number lands in chiffre3d.
            If trg3 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_2.Left - 30 = ctrl2.Left And triangle51_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61

            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            If trg3 = 1 Then
                ' In this attempt trh3 flags a right neighbour, 30 px to the right with its g side
                ' coded 3 or 4, not a piece above. No piece below is looked for.
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle51_2.Left + 30 = ctrl3.Left And triangle51_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle51_2.Top = triangle51_1.Top
                                            triangle51_2.Left = triangle51_1.Left
                                            triangle51_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If
            ' The overlap check again runs on the snapped position from this attempt.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_2.Top = ctrl4.Top And triangle51_2.Left = ctrl4.Left And ctrl4.Name <> "triangle51_2" Then

                                    triangle51_2.Enabled = True
                                    triangle51_2.Top = triangle51_1.Top
                                    triangle51_2.Left = triangle51_1.Left
                                    triangle51_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61

            ' Window for a drop below a placed piece. Row 1 pairs chiffre2b with chiffre1h, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                fenetre3 = New calculseul
                fenetre3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2b
                    fenetre3.chiffre2.Text = chiffre1h
                    fenetre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 2 and chiffre1h = 1 show 2 - 1 under subtraction.
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = ":"
                End If
                ' Row 2 is filled only if the left neighbour matched, shown by trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only if the right neighbour matched, shown by trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4g
                        fenetre3.chiffre6.Text = chiffre1d
                        fenetre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = ":"
                    End If
                End If
                ' The same blanking rules as the other two windows apply here.
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If

                ' The multiplier labels are set only for rows that exist.
                If chiffremultiple = 1 Then
                    fenetre3.m1.Text = nombrechiffre & " " & "x"
                    fenetre3.m2.Text = nombrechiffre & " " & "x"

                    If trd3 = 1 Then
                        fenetre3.m3.Text = nombrechiffre & " " & "x"
                        fenetre3.m4.Text = nombrechiffre & " " & "x"

                    End If
                    If trh3 = 1 Then
                        fenetre3.m5.Text = nombrechiffre & " " & "x"
                        fenetre3.m6.Text = nombrechiffre & " " & "x"

                    End If
                End If
            End If
        End If

        ' No attempt found a placed piece in range, so the piece goes back onto triangle51_1's
        ' position. It was never disabled, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_2.Top = triangle51_1.Top
            triangle51_2.Left = triangle51_1.Left

        End If

        ' Only a drop that opened a window reaches this with a flag set, because every rejection
        ' exits earlier. The counter therefore grows by exactly one per accepted placement, and
        ' compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
