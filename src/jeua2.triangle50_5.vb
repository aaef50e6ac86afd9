Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on triangle50_5; the code treats e.button = 1 as the left button
    ''' and e.button = 2 as the right one.
    ''' </summary>
    Private Sub triangle50_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_5.MouseUpEvent
        ' Each of the three locals belongs to one of the three placement branches below, and those
        ' branches exclude each other through trg1 and trg2, so at most one calculseul form is
        ' created per drop.
        Dim calculmoins As calculseul
        Dim calculplus As calculseul
        Dim calculmultiplier As calculseul
        ' Button 2 swaps to triangle50_6 and leaves the sub, so the snap checks below do not run.
        If e.button = 2 Then
            triangle50_5.Visible = False
            triangle50_6.Visible = True
            ' Raising triangle50_6 in the z-order keeps it drawn above neighbouring pieces in the
            ' panel once it takes this piece's place.
            triangle50_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown; any other button value falls through to the
            ' snap logic with the flag left as it was.
            _mouseDown = False
        End If
        trg1 = 0 'let r.triangle put together if they are well linked
        trd1 = 0
        trh1 = 0
        trg2 = 0 'let r.triangle put together if they are well linked
        trd2 = 0
        trh2 = 0
        ' Every flag starts at 0 on each release because the branches below choose their path only
        ' from these values; a 1 left over from an earlier drop would skip the left and above
        ' branches.
        trg3 = 0
        trd3 = 0
        trh3 = 0
        chiffre1g = 6 ' red triangle always contain "6" unless they are rotated
        ' These three fixed digits belong to this piece: chiffre1g is paired with the piece on its
        ' left, chiffre1d with the piece on its right, and chiffre1b with the piece 53 below it.
        chiffre1d = 5
        chiffre1b = 2
        ' Anchor search: every name from triangle1_2 to triangle61_6 with an even suffix is built
        ' and compared against each control in Panel1, so 183 names are checked against the whole
        ' control list.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                'box triangle vs box socle
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'if the triangle is placed
                            ' Mid from position 9 drops the eight letters of "triangle", so the
                            ' name triangle12_4 gives the key coul12_4d. The trailing d, g or h
                            ' matches the chiffre field that is read after chiffrage on the same
                            ' key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' No argument is passed: the key travels in couleur1 and couleur is
                            ' tested right after the call, so couleur1 has to be assigned just
                            ' before every call.
                            Call couleur_triangle()
                            ' A drop counts as next to this anchor when the piece lies within 10,
                            ' edges included, of the slot 30 to the right of the anchor. Example:
                            ' with the anchor at Left 100, Top 200 and the piece released at Left
                            ' 137, Top 195, the differences are 137 - 130 = 7 and 195 - 200 = -5,
                            ' both inside ±10, so the piece is pulled to Left 130, Top 200.
                            If triangle50_5.Top - ctrl.Top <= 10 And triangle50_5.Top - ctrl.Top >= -10 And (triangle50_5.Left) - (ctrl.Left + 30) <= 10 And (triangle50_5.Left) - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur values 3 and 4 accept a link on this side; any
                                ' other value sends the piece home and ends the whole drop at
                                ' once, even if another anchor later in the scan would have
                                ' fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The key travels in chiffre the same way. chiffred is stored
                                    ' in chiffre2d right after the call, and chiffre is reassigned
                                    ' before every later chiffrage call in this handler.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle50_5.Top = ctrl.Top
                                    triangle50_5.Left = ctrl.Left + 30
                                    ' Disabled is the mark this code uses for a placed piece,
                                    ' because the anchor, neighbour and overlap scans accept only
                                    ' disabled controls, so the piece now counts as placed for
                                    ' later drops.
                                    triangle50_5.Enabled = False
                                    ' trg1 = 1 selects the right-of-anchor branch; the left and
                                    ' above branches below run only while trg1 is still 0.
                                    trg1 = 1
                                Else
                                    ' The piece goes back to triangle50_2's current position,
                                    ' which every rejection path in this handler uses as the home
                                    ' spot.
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        'The user must put the related triangle on the socle3 before putting on the second triangle on socle2 and the third one on socle4
        If trg1 = 1 Then
            'box triangle vs box socle
            For c = 1 To 61
                ' Right-neighbour search: a disabled even-suffixed piece must sit exactly 30 to
                ' the right at the same Top. Because placed pieces are snapped to exact offsets,
                ' plain equality replaces the ±10 tolerance, and the height test used for anchors
                ' is not applied.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is read through its g-suffixed key, and its
                                ' chiffreg ends up in the second row of sums, paired with
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle50_5.Left) + 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                    ' Colours 1 and 4 are accepted here, a different pair from the
                                    ' anchor test. On a mismatch the piece is re-enabled, because
                                    ' the snap above had already disabled it, and then sent home.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 decides whether the second row of the calculseul
                                        ' form gets numbers or slashes.
                                        trd1 = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        triangle50_5.Enabled = True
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
            'box triangle vs box socle
            For f = 1 To 61
                ' Below-neighbour search: a placed piece whose Top is exactly 53 more than this
                ' piece's, at the same Left; 53 is the same vertical step used when snapping above
                ' an anchor further down.
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle50_5.Top + 53 = ctrl3.Top And triangle50_5.Left = ctrl3.Left Then
                                    ' Every couleur value from 1 to 4 is accepted for the piece
                                    ' below; only a value outside that range rejects the drop and
                                    ' sends the piece home.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h is filled by this path and by the
                                        ' left-of-anchor branch, and it always feeds the third
                                        ' row, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        triangle50_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'The user has put all the triangle together : put the last triangle back on the original socle
        For h = 1 To 61
            ' Overlap check: odd-suffixed names from triangle1_1 to triangle61_5 are scanned for a
            ' placed piece at exactly this piece's coordinates. The name test excludes
            ' triangle50_5 itself, since it belongs to that odd set, and only an exact match of
            ' Top and Left counts as a clash.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then

                                ' A clash re-enables the piece and sends it home before any form
                                ' is shown or the counter changes, even when trg1 is already 1.
                                triangle50_5.Enabled = True
                                triangle50_5.Top = triangle50_2.Top
                                triangle50_5.Left = triangle50_2.Left
                                triangle50_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '____________________________________________________________________
        'Let r.triangle put together if they are well linked
        If trg1 = 1 Then
            ' A single calculseul form is created and shown for this branch, and its fields are
            ' written after Show, so the form appears first and then receives its numbers.
            calculplus = New calculseul
            calculplus.Show()
            'operation : add with 1, subtract with 2, multiply with 3, divise with 4
            If operation = 1 Then
                calculplus.chiffre1.Text = chiffre2d
                calculplus.chiffre2.Text = chiffre1g
                calculplus.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger digit goes first, so the shown difference is not
                ' negative. Example: chiffre2d = 3 and chiffre1g = 6 makes 3 > 6 false, so the
                ' form shows 6 - 3; with equal digits the Else branch runs and either order looks
                ' the same.
                If chiffre2d > chiffre1g Then
                    calculplus.chiffre1.Text = chiffre2d
                    calculplus.chiffre2.Text = chiffre1g
                Else
                    calculplus.chiffre1.Text = chiffre1g
                    calculplus.chiffre2.Text = chiffre2d
                End If
                calculplus.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer, and Int(2 * Rnd() + 1)
                ' turns Rnd's range [0, 1) into 1 or 2 with roughly even odds; 1 keeps the
                ' neighbour's digit first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculplus.chiffre1.Text = chiffre2d
                    calculplus.chiffre2.Text = chiffre1g
                Else
                    calculplus.chiffre1.Text = chiffre1g
                    calculplus.chiffre2.Text = chiffre2d
                End If
                calculplus.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger digit first, so digits 6 and 3 always show as 6 :
                ' 3 whichever piece they came from.
                If chiffre2d > chiffre1g Then
                    calculplus.chiffre1.Text = chiffre2d
                    calculplus.chiffre2.Text = chiffre1g
                Else
                    calculplus.chiffre1.Text = chiffre1g
                    calculplus.chiffre2.Text = chiffre2d
                End If
                calculplus.signe1.Text = ":"
            End If

            ' The second and third rows repeat the same four rules with the neighbours' digits,
            ' and each row is filled only when its own link flag is 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculplus.chiffre3.Text = chiffre3g
                    calculplus.chiffre4.Text = chiffre1d
                    calculplus.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculplus.chiffre3.Text = chiffre3g
                        calculplus.chiffre4.Text = chiffre1d
                    Else
                        calculplus.chiffre3.Text = chiffre1d
                        calculplus.chiffre4.Text = chiffre3g
                    End If
                    calculplus.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculplus.chiffre3.Text = chiffre3g
                        calculplus.chiffre4.Text = chiffre1d
                    Else
                        calculplus.chiffre3.Text = chiffre1d
                        calculplus.chiffre4.Text = chiffre3g
                    End If
                    calculplus.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculplus.chiffre3.Text = chiffre3g
                        calculplus.chiffre4.Text = chiffre1d
                    Else
                        calculplus.chiffre3.Text = chiffre1d
                        calculplus.chiffre4.Text = chiffre3g
                    End If
                    calculplus.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then
                If operation = 1 Then
                    calculplus.chiffre5.Text = chiffre4h
                    calculplus.chiffre6.Text = chiffre1b
                    calculplus.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculplus.chiffre5.Text = chiffre4h
                        calculplus.chiffre6.Text = chiffre1b
                    Else
                        calculplus.chiffre5.Text = chiffre1b
                        calculplus.chiffre6.Text = chiffre4h
                    End If
                    calculplus.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculplus.chiffre5.Text = chiffre4h
                        calculplus.chiffre6.Text = chiffre1b
                    Else
                        calculplus.chiffre5.Text = chiffre1b
                        calculplus.chiffre6.Text = chiffre4h
                    End If
                    calculplus.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculplus.chiffre5.Text = chiffre4h
                        calculplus.chiffre6.Text = chiffre1b
                    Else
                        calculplus.chiffre5.Text = chiffre1b
                        calculplus.chiffre6.Text = chiffre4h
                    End If
                    calculplus.signe3.Text = ":"
                End If
            End If

            ' A row with no linked neighbour shows slashes and its result box is disabled, so only
            ' sums that exist can be answered.
            If trd1 = 0 Then
                calculplus.chiffre3.Text = "/"
                calculplus.chiffre4.Text = "/"
                calculplus.resultat2.Text = "/"
                calculplus.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculplus.chiffre5.Text = "/"
                calculplus.chiffre6.Text = "/"
                calculplus.resultat3.Text = "/"
                calculplus.resultat3.Enabled = False
            End If

            ' The total box is disabled only when neither extra row exists; with one extra row
            ' linked it stays active.
            If trd1 = 0 And trh1 = 0 Then
                calculplus.total.Text = "/"
                calculplus.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each label next to a filled number gets nombrechiffre
            ' followed by " x", so a nombrechiffre of 3 gives "3 x"; labels m3 to m6 follow the
            ' same row flags as the numbers.
            If chiffremultiple = 1 Then
                calculplus.m1.Text = nombrechiffre & " " & "x"
                calculplus.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculplus.m3.Text = nombrechiffre & " " & "x"
                    calculplus.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculplus.m5.Text = nombrechiffre & " " & "x"
                    calculplus.m6.Text = nombrechiffre & " " & "x"
                End If

            End If
        End If

        '____________________________________________________________________
        'Let r.triangle put together if they are well linked
        If trg1 = 0 Then
            ' Left-of-anchor branch, tried only when the right-of-anchor test linked nothing: the
            ' slot is 30 to the left of the anchor, with the same ±10 tolerance. Example: with the
            ' anchor at Left 100, Top 200, a release at Left 75 gives 75 - 70 = 5, so the piece
            ' snaps to Left 70.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    'box triangle vs box socle
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'if the triangle is placed
                                ' The anchor is read through its g key. If couleur is 1 or 4, its
                                ' chiffreg is kept in chiffre2g and later paired with chiffre1d in
                                ' the first row.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle50_5.Top) - ctrl.Top <= 10 And (triangle50_5.Top) - ctrl.Top >= -10 _
                                And (triangle50_5.Left - (ctrl.Left - 30) <= 10) And (triangle50_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_5.Top = ctrl.Top
                                        triangle50_5.Left = ctrl.Left - 30
                                        triangle50_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour to the left: a piece exactly 30 to the left at the same Top, read through
            ' its d key and accepted for colours 3 or 4. Its digit goes to chiffre3d and is paired
            ' with chiffre1g.
            If trg2 = 1 Then
                'box triangle vs box socle
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle50_5.Left) - 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour below uses the same exact 53 offset and colour rule as in the
            ' right-of-anchor branch, so both branches share chiffre4h.
            If trg2 = 1 Then
                'box triangle vs box socle
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle50_5.Top + 53 = ctrl3.Top And triangle50_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'The user has put all the triangle together : put the last triangle back on the original socle
            For h = 1 To 61
                ' The same exact-overlap test runs for this branch even when trg2 stayed 0, so a
                ' release landing exactly on a placed odd-suffixed piece is also sent home.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                    triangle50_5.Enabled = True
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    triangle50_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '____________________________________________________________________
            'Let r.triangle put together if they are well linked
            If trg2 = 1 Then
                ' This form pairs chiffre2g with chiffre1d in the first row, chiffre3d with
                ' chiffre1g in the second and chiffre4h with chiffre1b in the third, using the
                ' ordering rules described above.
                calculmoins = New calculseul
                calculmoins.Show()
                'operation : add with 1, substract with 2, multiply with 3, divise with 4
                If operation = 1 Then
                    calculmoins.chiffre1.Text = chiffre2g
                    calculmoins.chiffre2.Text = chiffre1d
                    calculmoins.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 and chiffre1d = 5 makes 7 > 5 true, so the first row
                    ' reads 7 - 5.
                    If chiffre2g > chiffre1d Then
                        calculmoins.chiffre1.Text = chiffre2g
                        calculmoins.chiffre2.Text = chiffre1d
                    Else
                        calculmoins.chiffre1.Text = chiffre1d
                        calculmoins.chiffre2.Text = chiffre2g
                    End If
                    calculmoins.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculmoins.chiffre1.Text = chiffre2g
                        calculmoins.chiffre2.Text = chiffre1d
                    Else
                        calculmoins.chiffre1.Text = chiffre1d
                        calculmoins.chiffre2.Text = chiffre2g
                    End If
                    calculmoins.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculmoins.chiffre1.Text = chiffre2g
                        calculmoins.chiffre2.Text = chiffre1d
                    Else
                        calculmoins.chiffre1.Text = chiffre1d
                        calculmoins.chiffre2.Text = chiffre2g
                    End If
                    calculmoins.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculmoins.chiffre3.Text = chiffre3d
                        calculmoins.chiffre4.Text = chiffre1g
                        calculmoins.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculmoins.chiffre3.Text = chiffre3d
                            calculmoins.chiffre4.Text = chiffre1g
                        Else
                            calculmoins.chiffre3.Text = chiffre1g
                            calculmoins.chiffre4.Text = chiffre3d
                        End If
                        calculmoins.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculmoins.chiffre3.Text = chiffre3d
                            calculmoins.chiffre4.Text = chiffre1g
                        Else
                            calculmoins.chiffre3.Text = chiffre1g
                            calculmoins.chiffre4.Text = chiffre3d
                        End If
                        calculmoins.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculmoins.chiffre3.Text = chiffre3d
                            calculmoins.chiffre4.Text = chiffre1g
                        Else
                            calculmoins.chiffre3.Text = chiffre1g
                            calculmoins.chiffre4.Text = chiffre3d
                        End If
                        calculmoins.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculmoins.chiffre5.Text = chiffre4h
                        calculmoins.chiffre6.Text = chiffre1b
                        calculmoins.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculmoins.chiffre5.Text = chiffre4h
                            calculmoins.chiffre6.Text = chiffre1b
                        Else
                            calculmoins.chiffre5.Text = chiffre1b
                            calculmoins.chiffre6.Text = chiffre4h
                        End If
                        calculmoins.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculmoins.chiffre5.Text = chiffre4h
                            calculmoins.chiffre6.Text = chiffre1b
                        Else
                            calculmoins.chiffre5.Text = chiffre1b
                            calculmoins.chiffre6.Text = chiffre4h
                        End If
                        calculmoins.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculmoins.chiffre5.Text = chiffre4h
                            calculmoins.chiffre6.Text = chiffre1b
                        Else
                            calculmoins.chiffre5.Text = chiffre1b
                            calculmoins.chiffre6.Text = chiffre4h
                        End If
                        calculmoins.signe3.Text = ":"
                    End If
                End If

                ' Rows without a link are blanked with slashes just as in the right-of-anchor
                ' branch.
                If trd2 = 0 Then
                    calculmoins.chiffre3.Text = "/"
                    calculmoins.chiffre4.Text = "/"
                    calculmoins.resultat2.Text = "/"
                    calculmoins.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculmoins.chiffre5.Text = "/"
                    calculmoins.chiffre6.Text = "/"
                    calculmoins.resultat3.Text = "/"
                    calculmoins.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculmoins.total.Text = "/"
                    calculmoins.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculmoins.m1.Text = nombrechiffre & " " & "x"
                    calculmoins.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calculmoins.m3.Text = nombrechiffre & " " & "x"
                        calculmoins.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calculmoins.m5.Text = nombrechiffre & " " & "x"
                        calculmoins.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If
            End If
        End If
        '____________________________________________________________________
        'Let r.triangle put together if they are well linked
        If trg1 = 0 And trg2 = 0 Then
            ' Above-anchor branch, tried only when neither side test linked: the piece must be
            ' released within ±10 of the slot 53 above the anchor, at the anchor's Left. Example:
            ' with the anchor at Top 300, Left 120, a release at Top 240, Left 118 gives 240 - 300
            ' + 53 = -7 and 118 - 120 = -2, so the piece snaps to Top 247, Left 120.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    'box triangle vs box socle
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'if the triangle is placed
                                ' The anchor is read through its h key and any couleur from 1 to 4
                                ' is accepted; the resulting chiffre2h is later paired with
                                ' chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                If (triangle50_5.Top) - ctrl.Top + 53 <= 10 And (triangle50_5.Top) - ctrl.Top + 53 >= -10 And ((triangle50_5.Left) - ctrl.Left <= 10) And ((triangle50_5.Left) - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Subtracting 53 puts the piece directly above the anchor,
                                        ' the same vertical step the below-neighbour checks
                                        ' expect.
                                        triangle50_5.Top = ctrl.Top - 53
                                        triangle50_5.Left = ctrl.Left
                                        triangle50_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_5.Top = triangle50_2.Top
                                        triangle50_5.Left = triangle50_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping above, a neighbour is looked for exactly 30 to the left at the same
            ' Top, read through its d key and accepted for colours 3 or 4.
            If trg3 = 1 Then
                'box triangle vs box socle
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle50_5.Left) - 30 = ctrl2.Left And triangle50_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A second neighbour is looked for exactly 30 to the right at the same Top, read
            ' through a g key and accepted for colours 1 or 4.
            If trg3 = 1 Then
                'box triangle vs box socle
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle50_5.Left) + 30 = ctrl3.Left And triangle50_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle50_5.Top = triangle50_2.Top
                                            triangle50_5.Left = triangle50_2.Left
                                            triangle50_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'The user has put all the triangle together : put the last triangle back on the original socle
            For h = 1 To 61
                ' Overlap test for the above-anchor branch; it also runs when no anchor was found,
                ' so an unsnapped release exactly on a placed odd-suffixed piece is sent home.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle50_5.Top = ctrl4.Top And triangle50_5.Left = ctrl4.Left And ctrl4.Name <> "triangle50_5" Then
                                    triangle50_5.Enabled = True
                                    triangle50_5.Top = triangle50_2.Top
                                    triangle50_5.Left = triangle50_2.Left
                                    triangle50_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '____________________________________________________________________
            'Let r.triangle put together if they are well linked
            If trg3 = 1 Then
                ' This form pairs chiffre2h with chiffre1b in its first row and chiffre3d with
                ' chiffre1g in its second, under the same operation rules.
                calculmultiplier = New calculseul
                calculmultiplier.Show()
                'operation : add with 1, substract with 2, multiply with 3, divise with 4
                If operation = 1 Then
                    calculmultiplier.chiffre1.Text = chiffre2h
                    calculmultiplier.chiffre2.Text = chiffre1b
                    calculmultiplier.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculmultiplier.chiffre1.Text = chiffre2h
                        calculmultiplier.chiffre2.Text = chiffre1b
                    Else
                        calculmultiplier.chiffre1.Text = chiffre1b
                        calculmultiplier.chiffre2.Text = chiffre2h
                    End If
                    calculmultiplier.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculmultiplier.chiffre1.Text = chiffre2h
                        calculmultiplier.chiffre2.Text = chiffre1b
                    Else
                        calculmultiplier.chiffre1.Text = chiffre1b
                        calculmultiplier.chiffre2.Text = chiffre2h
                    End If
                    calculmultiplier.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' With chiffre2h = 2 and chiffre1b = 2, the test 2 > 2 is false, so the Else
                    ' order is used and the row reads 2 : 2.
                    If chiffre2h > chiffre1b Then
                        calculmultiplier.chiffre1.Text = chiffre2h
                        calculmultiplier.chiffre2.Text = chiffre1b
                    Else
                        calculmultiplier.chiffre1.Text = chiffre1b
                        calculmultiplier.chiffre2.Text = chiffre2h
                    End If
                    calculmultiplier.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculmultiplier.chiffre3.Text = chiffre3d
                        calculmultiplier.chiffre4.Text = chiffre1g
                        calculmultiplier.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculmultiplier.chiffre3.Text = chiffre3d
                            calculmultiplier.chiffre4.Text = chiffre1g
                        Else
                            calculmultiplier.chiffre3.Text = chiffre1g
                            calculmultiplier.chiffre4.Text = chiffre3d
                        End If
                        calculmultiplier.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculmultiplier.chiffre3.Text = chiffre3d
                            calculmultiplier.chiffre4.Text = chiffre1g
                        Else
                            calculmultiplier.chiffre3.Text = chiffre1g
                            calculmultiplier.chiffre4.Text = chiffre3d
                        End If
                        calculmultiplier.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculmultiplier.chiffre3.Text = chiffre3d
                            calculmultiplier.chiffre4.Text = chiffre1g
                        Else
                            calculmultiplier.chiffre3.Text = chiffre1g
                            calculmultiplier.chiffre4.Text = chiffre3d
                        End If
                        calculmultiplier.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculmultiplier.chiffre5.Text = chiffre4h
                        calculmultiplier.chiffre6.Text = chiffre1b
                        calculmultiplier.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculmultiplier.chiffre5.Text = chiffre4h
                            calculmultiplier.chiffre6.Text = chiffre1b
                        Else
                            calculmultiplier.chiffre5.Text = chiffre1b
                            calculmultiplier.chiffre6.Text = chiffre4h
                        End If
                        calculmultiplier.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculmultiplier.chiffre5.Text = chiffre4h
                            calculmultiplier.chiffre6.Text = chiffre1b
                        Else
                            calculmultiplier.chiffre5.Text = chiffre1b
                            calculmultiplier.chiffre6.Text = chiffre4h
                        End If
                        calculmultiplier.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculmultiplier.chiffre5.Text = chiffre4h
                            calculmultiplier.chiffre6.Text = chiffre1b
                        Else
                            calculmultiplier.chiffre5.Text = chiffre1b
                            calculmultiplier.chiffre6.Text = chiffre4h
                        End If
                        calculmultiplier.signe3.Text = ":"
                    End If
                End If

                ' Rows whose flag stayed 0 are blanked the same way as in the other two branches.
                If trd3 = 0 Then
                    calculmultiplier.chiffre3.Text = "/"
                    calculmultiplier.chiffre4.Text = "/"
                    calculmultiplier.resultat2.Text = "/"
                    calculmultiplier.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculmultiplier.chiffre5.Text = "/"
                    calculmultiplier.chiffre6.Text = "/"
                    calculmultiplier.resultat3.Text = "/"
                    calculmultiplier.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculmultiplier.total.Text = "/"
                    calculmultiplier.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculmultiplier.m1.Text = nombrechiffre & " " & "x"
                    calculmultiplier.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculmultiplier.m3.Text = nombrechiffre & " " & "x"
                        calculmultiplier.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculmultiplier.m5.Text = nombrechiffre & " " & "x"
                        calculmultiplier.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If
            End If
        End If


        ' A drop adds one to compteurtriangle whichever branch linked it, but only after every
        ' overlap exit has been passed; compteur then shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no branch linked, the piece was never disabled, so it simply goes back to
        ' triangle50_2's spot, ready to be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_5.Top = triangle50_2.Top
            triangle50_5.Left = triangle50_2.Left

        End If
    End Sub
End Class
