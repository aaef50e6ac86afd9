' Handles the mouse release on triangle39_1: it tries to snap the piece against a piece already
' placed in Panel1, checks the couleur value of each side that touches, and for an accepted drop
' opens a calculseul form filled with number pairs. Three attempts run in order, and each runs
' only when the previous one did not snap: to the right of an anchor, to the left of one, then
' above one. Placed pieces are those with Enabled = False, found by scanning Panel1.Controls for
' names built as triangleN_M. Side values come from couleur_triangle() and chiffrage(), which are
' driven through the shared fields couleur1/couleur and chiffre/chiffred, chiffreg, chiffreh. A
' rejected side or an exact overlap puts the piece back at triangle39_2's position and stops the
' handler; an accepted drop increments compteurtriangle.
Imports AxTransPicture
Imports System.Math
Imports System.Media
Imports System.Drawing.Imaging

Partial Public Class jeua3
    Inherits Form


    ''' <summary>
    ''' Every exit path leaves triangle39_1 either snapped and disabled, or back at triangle39_2's
    ''' position and enabled; only an accepted snap reaches the counter update at the end.
    ''' </summary>
    Private Sub triangle39_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle39_1.MouseUpEvent
        ' The right button swaps the visible image to triangle39_2. The snap checks below do not
        ' run.
        If e.button = 2 Then
            triangle39_1.Visible = False
            triangle39_2.Visible = True
            triangle39_2.BringToFront()
            Exit Sub

        End If
        ' Any button value other than 1 or 2 still runs the snap checks below, but leaves
        ' _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' A new calculseul instance is created for each accepted drop, so earlier calculation
        ' windows stay open alongside the new one.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' The nine flags record which attempt snapped (trg1, trg2, trg3) and which extra sides
        ' matched (trd*, trh*). They are cleared on every release so a previous drop cannot leave
        ' a row or the counter enabled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side numbers: left 6, right 9, bottom 3. Each is paired with
        ' the touching neighbour's number on the calculseul form, e.g. chiffre1g = 6 goes with the
        ' anchor's right-side value when the piece sits to the anchor's right.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1b = 3

        ' 61 values of a times the suffixes 2, 4 and 6 give 183 names, and each name triggers a
        ' full scan of Panel1.Controls. Only controls whose name ends in _2, _4 or _6 can serve as
        ' anchors in any of the three attempts.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler marks an accepted piece by disabling it, so Enabled = False
                        ' is used as "already placed". The second condition keeps only anchors
                        ' whose top is more than one triangle1_1 height above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so "triangle12_4" gives "coul12_4d". The suffix d, g or h
                            ' names the side being asked about.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is assigned just before this call and couleur is tested
                            ' after it, so the call runs for every placed candidate even when the
                            ' position test below fails.
                            couleur_triangle()
                            ' Both offsets must lie within ±10 of the slot to the anchor's right.
                            ' Example: anchor at Left 100, Top 200 and a drop at Left 135, Top 195
                            ' gives 135 − 130 = 5 and 195 − 200 = −5, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle39_1.Top - ctrl.Top <= 10 And triangle39_1.Top - ctrl.Top >= -10 And (triangle39_1.Left - (ctrl.Left + 30) <= 10 And triangle39_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 1 or 4 on the anchor's d side accepts a piece on
                                ' that side; any other value rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage() is fed through chiffre and its d-side result is
                                    ' read from chiffred; the copy is kept in chiffre2d for the
                                    ' first row of the form.
                                    chiffre2d = chiffred

                                    ' The loop keeps scanning after this snap, so any later anchor
                                    ' is tested against the piece's new, aligned position rather
                                    ' than the drop point.
                                    triangle39_1.Top = ctrl.Top
                                    triangle39_1.Left = ctrl.Left + 30
                                    ' Disabling here makes the piece count as placed, both for the
                                    ' overlap checks below and for later drops of other pieces.
                                    triangle39_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece has not been disabled on this path, so only its
                                    ' position is restored before leaving.
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' After snapping, the piece is on the grid, so neighbours are matched by exact offsets
        ' instead of the ±10 tolerance. These loops do not apply the socle1 height condition.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A neighbour exactly 30 to the right at the same Top touches this
                                ' piece's right side, so that neighbour's g side is read.
                                If triangle39_1.Left + 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' If several controls matched this exact position, the
                                        ' last one scanned would decide chiffre3g.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        ' The snap above disabled the piece, so it must be
                                        ' re-enabled here or it would stay counted as placed after
                                        ' being sent back.
                                        triangle39_1.Enabled = True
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

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' A neighbour exactly 53 lower at the same Left is the one below,
                                ' and its h side is read.
                                If triangle39_1.Top + 53 = ctrl3.Top And triangle39_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        ' chiffre4h is shared by the first two attempts; only the
                                        ' one that sets trh1 or trh2 shows it on a form.
                                        trh1 = 1

                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        triangle39_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Overlap check against controls ending in _1, _3 or _5. It runs even when trg1 is 0;
        ' placed pieces from the neighbour loops above are not re-examined here.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle39_1 is itself in this list
                            ' (a = 39, i = 1) and, once snapped, is disabled and shares its own
                            ' position.
                            If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And ctrl4.Name <> "triangle39_1" Then
                                triangle39_1.Enabled = True
                                triangle39_1.Top = triangle39_2.Top
                                triangle39_1.Left = triangle39_2.Left
                                triangle39_1.Enabled = True

                                ' Leaving here means no calculseul form is shown and the counter
                                ' does not move, even though trd1 or trh1 may already be set.
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next


        ' Show() does not wait for the form to close, so the labels set after it still appear on
        ' the open window.
        If trg1 = 1 Then
            calcul1 = New calculseul()
            calcul1.Show()
            ' operation chooses the sign and how the two numbers are ordered: 1 keeps the anchor's
            ' number first, 2 and 4 put the larger first, 3 picks the order at random. Any other
            ' value leaves the first row's labels unset.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two numbers are equal the Else branch runs, which puts chiffre1g first;
                ' the displayed pair is the same either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the timer. Rnd is in [0, 1), so 2 * Rnd() + 1 is in
                ' [1, 3) and Int gives 1 or 2; e.g. Rnd = 0.7 gives 2.4, so mul = 2 and the own
                ' number goes first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction; nothing here checks
                ' that the quotient is whole.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"

            End If
            ' The second row pairs the right-hand neighbour's g value with this piece's right
            ' number chiffre1d, and is filled only if that neighbour matched.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"

                End If
            End If
            ' The third row pairs the lower neighbour's h value with this piece's bottom number
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"

                End If

            End If
            ' Rows without a matching neighbour show "/" and their result field is disabled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With only the first row in use, the total field is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand gets the nombrechiffre label followed
            ' by " x"; labels of unused rows are left as they are.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The second attempt runs only when the first did not snap; a first attempt that rejected
        ' the drop has already left through Exit Sub.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same anchor filter as the first attempt, but the anchor's g side is
                            ' read because the piece would sit on its left.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 to the left of the anchor; e.g. an anchor
                                ' at Left 100 gives a slot at 70, and a drop at Left 78
                                ' (difference 8) still snaps there.
                                If triangle39_1.Top - ctrl.Top <= 10 And triangle39_1.Top - ctrl.Top >= -10 And (triangle39_1.Left - (ctrl.Left - 30) <= 10 And triangle39_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle39_1.Top = ctrl.Top
                                        triangle39_1.Left = ctrl.Left - 30
                                        triangle39_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side snap and is
                                        ' never cleared in this handler.
                                        gauche = 1
                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' A neighbour another 30 further left touches this piece's left side, so its d side is
            ' read and must be couleur 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_1.Left - 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check is the same as in the first attempt; a match sets trh2
            ' instead of trh1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle39_1.Top + 53 = ctrl3.Top And triangle39_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first attempt, placed inside this branch so it runs
            ' only when the first attempt did not snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And ctrl4.Name <> "triangle39_1" Then
                                    triangle39_1.Enabled = True
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The form rows mirror the first attempt with the sides swapped: the anchor's g value
            ' pairs with chiffre1d, and the far-left neighbour's d value pairs with chiffre1g.
            If trg2 = 1 Then
                calcul2 = New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    ' For addition the anchor's number is always shown first, here chiffre2g.
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"

                End If
                ' Filled only when the neighbour further left matched; otherwise the trd2 = 0
                ' block below blanks this row.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"

                    End If
                End If
                ' Same pairing as the first attempt's third row: chiffre4h with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"

                    End If

                End If
                ' Blanking for unused rows follows the same rules as for calcul1.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The m labels follow the same trd2/trh2 flags as the rows they belong to.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If
        ' The third attempt runs only when neither side snap happened, and places the piece above
        ' an anchor.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece must be about 53 above the anchor: anchor Top 300 and
                                ' a drop at Top 250 give 250 − 300 + 53 = 3, within ±10, so the
                                ' piece snaps to Top 247. Left must match within ±10.
                                If triangle39_1.Top - ctrl.Top + 53 <= 10 And triangle39_1.Top - ctrl.Top + 53 >= -10 And (triangle39_1.Left - ctrl.Left <= 10 And triangle39_1.Left - ctrl.Left >= -10) Then
                                    ' The anchor's h side is read, and only couleur 2 or 4 accepts
                                    ' the piece.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle39_1.Top = ctrl.Top - 53
                                        triangle39_1.Left = ctrl.Left
                                        triangle39_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_1.Top = triangle39_2.Top
                                        triangle39_1.Left = triangle39_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Side neighbours are searched at exact offsets from the snapped position: 30 to the
            ' left here, 30 to the right in the next loop.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A neighbour 30 to the left gives its d value to chiffre3d.
                                    If triangle39_1.Left - 30 = ctrl2.Left And triangle39_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Both side checks set the same flag trd3, so a match on either side enables the
            ' form's second row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A neighbour 30 to the right gives its g value to chiffre3g.
                                    If triangle39_1.Left + 30 = ctrl3.Left And triangle39_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle39_1.Top = triangle39_2.Top
                                            triangle39_1.Left = triangle39_2.Left
                                            triangle39_1.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' Same overlap check again, reached only after the third attempt has run.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle39_1.Top = ctrl4.Top And triangle39_1.Left = ctrl4.Left And ctrl4.Name <> "triangle39_1" Then
                                    triangle39_1.Enabled = True
                                    triangle39_1.Top = triangle39_2.Top
                                    triangle39_1.Left = triangle39_2.Left
                                    triangle39_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' calcul3 is opened only if the above-anchor snap succeeded.
            If trg3 = 1 Then
                calcul3 = New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    ' The first row pairs the anchor's h value with this piece's bottom number
                    ' chiffre1b.
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"

                End If
                ' When trd3 is set, the second row shows chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"

                    End If
                End If

                ' The third row uses chiffre4h and chiffre1b under trh3, with the same ordering
                ' rules as the other rows.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"

                    End If

                End If
                ' Unused rows are blanked exactly as for calcul1 and calcul2.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' m labels follow the trd3/trh3 flags, so only rows in use get the nombrechiffre
                ' label.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' At most one of the three trg flags can be 1, so each accepted drop adds exactly 1;
        ' compteur shows the count converted to text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched no anchor at all returns home here. Rejections by colour or overlap
        ' have already restored the position and exited, so they never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_1.Top = triangle39_2.Top
            triangle39_1.Left = triangle39_2.Left
        End If

    End Sub


End Class
