' Handles the release of piece triangle38_4 on the board by looking up the other pieces in Panel1
' by name, testing their positions and edge values, and snapping this piece next to one placed
' piece. A placed piece is recognised by Enabled = False, and a snapped piece is marked the same
' way. Shared form state joins the steps: couleur1 or chiffre is set before each call to
' couleur_triangle() or chiffrage(), and couleur, chiffreg, chiffred or chiffreb is read right
' after it. Each attempt that snaps collects one value per touching edge. These values are then
' written into a new calculseul window, each paired with this piece's own fixed value for that
' edge. The attempts run in order (right, left, below), and each later one runs only while no
' earlier one has snapped.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of piece triangle38_4. A right release swaps in triangle38_5. Every
    ''' other release then tries to attach the piece to a placed piece, in a fixed order: to its
    ''' right, else to its left, else below it. Every touching edge must pass the colour test. A
    ''' successful drop opens one calculation window and adds one to the counter.
    ''' </summary>
    Private Sub triangle38_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_4.MouseUpEvent
        ' Button 2 hides this piece and brings triangle38_5 to the front. The snap logic below does
        ' not run for triangle38_4 after this.
        If e.button = 2 Then
            triangle38_4.Visible = False
            triangle38_5.Visible = True
            ' BringToFront makes the swapped-in piece draw above any control that overlaps it in
            ' the panel.
            triangle38_5.BringToFront()
            Exit Sub
        End If
        ' Only a button-1 release clears _mouseDown. A release with any other button except 2
        ' leaves _mouseDown as it was, but still runs all the snap logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared in this handler, so they keep their values between
        ' releases. Zeroing them makes each release start with nothing matched. trg1, trg2 and
        ' trg3 record which attempt snapped; the other six record extra neighbours found after
        ' that snap. The value fields such as chiffre2d are not reset, but each is only read
        ' behind its own flag, so a stale one is never shown.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values (4, 9 and 8). In every window, chiffre1g is
        ' paired with a neighbour's d value, chiffre1d with a neighbour's g value and chiffre1h
        ' with a neighbour's b value.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 8

        ' Builds each candidate name from triangle1_1, triangle1_3 and triangle1_5 up to
        ' triangle61_5, which is 183 names. For each name it scans every control in Panel1. Only
        ' names ending in 1, 3 or 5 can be snap targets, so triangle38_4 never matches itself
        ' here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A candidate counts only if it is already placed (Enabled = False), and
                        ' only while the piece's bottom (Top plus triangle1_1's height) lies above
                        ' socle1's Top. A release lower than that skips every attempt and ends
                        ' with the piece sent back to triangle38_1's position.
                        If ctrl.Enabled = False And triangle38_4.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the rest of the name, so triangle12_3 gives couleur1 = "coul12_3d".
                            ' couleur_triangle() runs for every placed candidate, whether or not
                            ' it is in range, before the position test.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop is in range when the piece lies within 10 px, both across
                            ' and down, of the spot 30 px right of the candidate at the same Top.
                            ' Example: a candidate at Left 200, Top 100 and a drop at Left 237,
                            ' Top 95 give 237 - 230 = 7 and 95 - 100 = -5. Both are within ±10, so
                            ' the piece snaps to Left 230, Top 100.
                            If triangle38_4.Top - ctrl.Top <= 10 And triangle38_4.Top - ctrl.Top >= -10 And triangle38_4.Left - (ctrl.Left + 30) <= 10 And triangle38_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 lets the piece sit on this side. The first
                                ' in-range candidate that fails ends the whole release at once and
                                ' sends the piece to triangle38_1's position, even if a later
                                ' candidate would pass.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre is set to the same edge name as couleur1 before
                                    ' chiffrage(). The value read from chiffred is kept in
                                    ' chiffre2d for row one of the window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle38_4.Top = ctrl.Top
                                    ' The piece snaps to the exact offset because the neighbour
                                    ' checks and the overlap check that follow compare positions
                                    ' with = and no tolerance.
                                    triangle38_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same mark the scans
                                    ' use to find placed candidates. The loops go on after a snap,
                                    ' so a later candidate in range can still snap the piece again
                                    ' or reject it.
                                    triangle38_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle38_4.Top = Me.triangle38_1.Top
                                    triangle38_4.Left = Me.triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' After a right-side snap, this looks for a placed piece exactly 30 px further right at
        ' the same Top. That piece's g edge touches this one and must give couleur 1 or 4. Unlike
        ' the first scan, this check has no height limit and no tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle38_4.Left + 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's g value is kept in chiffre3g, and trd1 =
                                        ' 1 makes the window fill row two from it.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A failing neighbour undoes the snap. The piece goes back
                                        ' to triangle38_1's position and is re-enabled, so it no
                                        ' longer counts as placed.
                                        triangle38_4.Top = Me.triangle38_1.Top
                                        triangle38_4.Left = Me.triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' Next it looks for a placed piece exactly 53 px above, at Top - 53 and the same Left. For
        ' example, with the piece at Top 153, a piece at Top 100 matches. That piece's b edge must
        ' give couleur 2 or 4, and its value fills row three through chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle38_4.Top - 53 = ctrl3.Top And triangle38_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle38_4.Top = Me.triangle38_1.Top
                                        triangle38_4.Left = Me.triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' This overlap check covers names ending in 2, 4 or 6. If a placed one sits at exactly the
        ' piece's Top and Left, the drop is undone and the handler returns before any window opens
        ' or the counter moves. It runs even when trg1 is 0; the piece has then not moved, so only
        ' an exact match on its dropped position sends it back.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle38_4 is in this list and,
                            ' once snapped, it is disabled at its own position.
                            If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                                triangle38_4.Enabled = True
                                triangle38_4.Top = triangle38_1.Top
                                triangle38_4.Left = triangle38_1.Left
                                triangle38_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' A right-side snap that passed every check opens one calculseul window. Row one is filled
        ' from chiffre2d and chiffre1g, row two from chiffre3g and chiffre1d, and row three from
        ' chiffre4b and chiffre1h.
        If trg1 = 1 Then

            Dim calcul As New calculseul

            ' Show opens the window without blocking, so the fields below are filled right after
            ' it appears.
            calcul.Show()

            ' operation picks how a row is shown. 1 puts the neighbour value first with "+". 2 and
            ' 4 put the larger value first, with "-" or ":". 3 uses "x" with the order chosen at
            ' random. Example: chiffre2d = 3, chiffre1g = 4 and operation 2 give 3 > 4 false, so
            ' the row reads 4 - 3. Any other operation value leaves the row unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' On equal values the Else branch runs, which shows the same number in both
                ' places.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2 with even odds. For example, Rnd() = 0.73 gives Int(2.46) = 2,
                ' and the piece's own value goes first.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row two pairs the right neighbour's g value, chiffre3g, with the piece's own
            ' chiffre1d under the same four operation rules.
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


            ' Row three pairs the value from the piece above, chiffre4b, with the piece's own
            ' chiffre1h.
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

            ' A row with no matching neighbour shows "/" in both number fields and in its result,
            ' and its result field is disabled.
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

            ' With neither extra neighbour only row one holds numbers, so the total field is also
            ' set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the text nombreChiffre followed by " x" goes into m1 and
            ' m2. It goes into m3 and m4, or m5 and m6, only when that row has a neighbour.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombreChiffre & " x"
                calcul.m2.Text = nombreChiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombreChiffre & " x"
                    calcul.m4.Text = nombreChiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombreChiffre & " x"
                    calcul.m6.Text = nombreChiffre & " x"

                End If
            End If
        End If
        ' The left-side attempt runs only when no right-side snap happened. It mirrors the right
        ' side: the target spot is 30 px left of a placed candidate, and that candidate's g edge
        ' must give couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle38_4.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 200 puts the target at Left 170. A
                                ' drop at Left 162 gives 162 - 170 = -8, which is in range, so the
                                ' piece snaps to Left 170.
                                If triangle38_4.Top - ctrl.Top <= 10 And triangle38_4.Top - ctrl.Top >= -10 And triangle38_4.Left - (ctrl.Left - 30) <= 10 And triangle38_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle38_4.Top = ctrl.Top
                                        triangle38_4.Left = ctrl.Left - 30
                                        triangle38_4.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 is set only on this left-side snap. Nothing
                                        ' in this handler clears it or reads it.
                                        gauche = 1
                                    Else
                                        triangle38_4.Top = Me.triangle38_1.Top
                                        triangle38_4.Left = Me.triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' After a left-side snap, the extra neighbours are a piece exactly 30 px to the left
            ' and one exactly 53 px above. The left one's d edge must give couleur 3 or 4, and its
            ' value goes to chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle38_4.Left - 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A failing neighbour undoes the snap and re-enables
                                            ' the piece, as in the right-side case.
                                            triangle38_4.Top = Me.triangle38_1.Top
                                            triangle38_4.Left = Me.triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' The piece above is checked just as after a right-side snap: its b edge must give
            ' couleur 2 or 4, and its value goes into chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle38_4.Top - 53 = ctrl3.Top And triangle38_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle38_4.Top = Me.triangle38_1.Top
                                            triangle38_4.Left = Me.triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next


            End If
            ' The overlap check runs again here because the left-side snap may have moved the
            ' piece onto a spot held by a placed piece ending in 2, 4 or 6.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                                    triangle38_4.Enabled = True
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    triangle38_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The window for a left-side snap pairs chiffre2g with chiffre1d in row one, chiffre3d
            ' with chiffre1g in row two and chiffre4b with chiffre1h in row three. Each row
            ' follows the same operation rules as before.
            If trg2 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()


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
                ' Row two is filled only if a piece exactly 30 px to the left passed its check.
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

                ' Row three is filled only if a piece exactly 53 px above passed its check.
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
                ' Rows whose flags stayed 0 are shown as "/" and their result fields are disabled,
                ' as in the right-side window.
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


                ' The same labelling as in the right-side window: m1 and m2 always get the text,
                ' and the other pairs get it only when their row is filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombreChiffre & " x"
                    calcul.m2.Text = nombreChiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombreChiffre & " x"
                        calcul.m4.Text = nombreChiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombreChiffre & " x"
                        calcul.m6.Text = nombreChiffre & " x"

                    End If
                End If

            End If
        End If
        ' The below attempt runs only when neither side snapped. The target spot is 53 px under a
        ' placed candidate at the same Left, and that candidate's b edge must give couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle38_4.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: a candidate at Top 100, Left 200 and a drop at Top 158,
                                ' Left 195 give 158 - 100 - 53 = 5 and 195 - 200 = -5. Both are
                                ' within ±10, so the piece snaps to Top 153, Left 200.
                                If triangle38_4.Top - ctrl.Top - 53 <= 10 And triangle38_4.Top - ctrl.Top - 53 >= -10 And triangle38_4.Left - ctrl.Left <= 10 And triangle38_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle38_4.Top = ctrl.Top + 53
                                        triangle38_4.Left = ctrl.Left
                                        triangle38_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle38_4.Top = Me.triangle38_1.Top
                                        triangle38_4.Left = Me.triangle38_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' After a below snap, only the side neighbours are checked and no piece above. A piece
            ' exactly 30 px to the left must give couleur 3 or 4 from its d edge; its value goes
            ' to chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle38_4.Left - 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle38_4.Top = Me.triangle38_1.Top
                                            triangle38_4.Left = Me.triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' A piece exactly 30 px to the right must give couleur 1 or 4 from its g edge. Here
            ' trh3 flags that right neighbour, not a piece above, and its value fills row three
            ' through chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle38_4.Left + 30 = ctrl3.Left And triangle38_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle38_4.Top = Me.triangle38_1.Top
                                            triangle38_4.Left = Me.triangle38_1.Left
                                            triangle38_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If


            ' The overlap check runs once more, for the position set by the below snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                                    triangle38_4.Enabled = True
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    triangle38_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' The window for a below snap pairs chiffre2b with chiffre1h in row one, chiffre3d
            ' with chiffre1g in row two and chiffre4g with chiffre1d in row three.
            If trg3 = 1 Then

                Dim calcul As New calculseul

                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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

                ' Row two is filled only if the left neighbour passed its check.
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


                ' Row three takes the right neighbour, so chiffre4g is paired with the piece's own
                ' chiffre1d.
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

                ' Unused rows are set to "/" and their result fields are disabled, as in the other
                ' two windows.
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

                ' The same labelling rule as the other windows; m5 and m6 here follow trh3, the
                ' right-side neighbour.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombreChiffre & " x"
                    calcul.m2.Text = nombreChiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombreChiffre & " x"
                        calcul.m4.Text = nombreChiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombreChiffre & " x"
                        calcul.m6.Text = nombreChiffre & " x"

                    End If
                End If

            End If

        End If
        ' No attempt snapped, either because the drop was too low or because it was out of every
        ' range. The piece returns to triangle38_1's position. It was never disabled in this case,
        ' so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_4.Top = triangle38_1.Top
            triangle38_4.Left = triangle38_1.Left
        End If
        ' This line is reached only when no rejection or overlap exit fired, so the counter goes
        ' up once per accepted drop, whichever attempt snapped. The new count is then assigned to
        ' compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
