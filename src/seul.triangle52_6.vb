' On mouse release, snaps the triangle52_6 piece beside a disabled piece on Panel1 when it is
' dropped within 10 pixels of one of three spots next to it. If the placement holds, it opens a
' calculseul form filled with arithmetic pairs. Pieces are found by building names of the form
' "triangle" + number + "_" + suffix and scanning Panel1.Controls. Colour and number values pass
' through the shared fields couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb around calls
' to couleur_triangle and chiffrage. Three placements are tried in a fixed order: 30 pixels right
' of an odd-suffixed piece, 30 pixels left of one, or 53 pixels below one. Each is followed by
' checks of the piece's other two neighbours, an overlap check and the form build. A rejected step
' returns the piece to triangle52_1's position and leaves the handler at once.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle52_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_6.MouseUpEvent
        ' A right click hides this piece and shows triangle52_1 in its place, above overlapping
        ' controls. The placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle52_6.Visible = False
            triangle52_1.Visible = True
            triangle52_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A middle click or any other non-right button
        ' still runs the whole placement logic below without touching that flag.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared in this handler and the later blocks test them, so
        ' they must start at 0 here. Digit 1, 2 or 3 names the placement (right of, left of, below
        ' an anchor). trg marks that the placement happened, and trd and trh mark whether the
        ' second and third neighbour matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own three values. In the forms built below, chiffre1g is paired
        ' with a neighbour's d value, chiffre1d with a g value and chiffre1h with a b value,
        ' whichever placement succeeded.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1h = 4

        ' First placement: each odd-suffixed name from triangle1_1 to triangle61_5 (61 x 3 = 183
        ' names) is a candidate anchor. A name with no control on Panel1 simply never matches.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give "triangle12_3". The even suffixes 2, 4 and 6
                ' are left for the overlap check further down.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Every control directly on Panel1 is compared with the name, so each candidate
                ' name costs a full pass over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only pieces that are already disabled, meaning placed, can anchor. The
                        ' piece's Top must also be above socle1.Top minus the height of
                        ' triangle1_1, so a drop at or below that line never snaps in this pass.
                        If ctrl.Enabled = False And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid is 1-based, and position 9 is the first character after
                            ' "triangle". Mid("triangle12_3", 9, 12) returns "12_3", so couleur1
                            ' becomes "coul12_3d"; the length 12 only caps how much is taken.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle runs before the distance test, so it runs for every
                            ' disabled anchor. Its effect on the shared couleur field is what the
                            ' colour test below reads.
                            couleur_triangle()

                            ' The target spot is 30 pixels right of the anchor at the same Top,
                            ' with ±10 pixels allowed on each axis. With an anchor at Left 200,
                            ' Top 100, a drop at Left 236, Top 105 differs by 6 and 5 and snaps to
                            ' Left 230, Top 100. A drop at Left 241 misses by 11.
                            If triangle52_6.Top - ctrl.Top <= 10 And triangle52_6.Top - ctrl.Top >= -10 And (triangle52_6.Left - (ctrl.Left + 30) <= 10 And triangle52_6.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 1 to 4 let the snap happen. Any other value sends
                                ' the piece back to triangle52_1's position and ends the handler
                                ' before any form or counter update.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"


                                    ' chiffrage is called with chiffre set, and its result is read
                                    ' from chiffred. It is copied into chiffre2d at once so the
                                    ' form build still has it after the later chiffrage calls.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is placed exactly on the spot, not where it was
                                    ' dropped. The neighbour checks that follow rely on exact
                                    ' equality against this position. Disabling it marks it as
                                    ' placed, the same state this handler looks for in other
                                    ' pieces.
                                    triangle52_6.Top = ctrl.Top
                                    triangle52_6.Left = ctrl.Left + 30
                                    triangle52_6.Enabled = False
                                    ' The scan does not stop at the first match. A later anchor
                                    ' that also passes the tests moves the piece again and
                                    ' replaces chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a rejected colour only the position is restored. Enabled
                                    ' keeps whatever value it had when the handler started.
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Second neighbour of placement 1 is a disabled odd-suffixed piece exactly 30 pixels to
        ' the right at the same Top. This runs only after the snap, so it tests the snapped
        ' position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Here the neighbour's g side is looked up, so triangle7_1 would
                                ' give "coul7_1g".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Exact equality is used, with no tolerance. With the piece
                                ' snapped to Left 230, Top 100, only a piece at Left 260, Top 100
                                ' qualifies.
                                If triangle52_6.Left + 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then

                                    ' This side accepts only couleur 1 or 4. Any other colour
                                    ' undoes the whole drop, putting the piece back and enabling
                                    ' it again so it can be moved.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"


                                        ' The neighbour's value is kept in chiffre3g, and trd1
                                        ' makes the form fill its second pair.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        triangle52_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour of placement 1 is a disabled piece exactly 53 pixels higher at the same
        ' Left. With the piece at Top 153, a piece at Top 100 qualifies.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Its b side is looked up, for example "coul7_3b" for triangle7_3.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()


                                If triangle52_6.Top - 53 = ctrl3.Top And triangle52_6.Left = ctrl3.Left Then
                                    ' Only couleur 3 or 4 are accepted above. Any other value
                                    ' undoes the drop as in the previous check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        triangle52_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check against every disabled even-suffixed piece. If one sits at exactly the
        ' piece's current Top and Left, the drop is undone. It runs even when nothing snapped,
        ' using wherever the piece currently is.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle52_6 is itself one of the even-suffixed names scanned, and
                            ' it was just disabled by the snap. Excluding its own name stops it
                            ' from matching itself.
                            If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                triangle52_6.Enabled = True
                                triangle52_6.Top = triangle52_1.Top
                                triangle52_6.Left = triangle52_1.Left
                                triangle52_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Placement 1 held through every check. A calculseul form is shown without blocking this
        ' form, Timer2 is started and valide is set to "1".
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 "+", 2 "-", 3 "x", 4 ":". The first pair is the anchor's
            ' d value (chiffre2d) with chiffre1g.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d 6 and chiffre1g 2
                ' the form reads 6 - 2. With chiffre2d 1 the order flips to 2 - 1.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2. Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then

                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else

                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else

                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"


            End If

            ' The second pair is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d, with the same sign and ordering rules.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else

                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then


                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else

                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else

                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third pair is filled only when the neighbour above matched. It pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then

                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else

                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h


                    Else

                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"

                End If
            End If
            ' A pair with no matching neighbour shows "/" in both operands and in its result box.
            ' The result box is disabled so it takes no input.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' With neither extra pair present the form holds a single calculation, and its total
            ' box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of an active pair reads nombrechiffre
            ' followed by " x", for example "3 x" when nombrechiffre is 3. m3 to m6 are set only
            ' for pairs that exist.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If


        ' Second placement, tried only when placement 1 did not snap. The piece goes 30 pixels
        ' left of an odd-suffixed anchor and is matched against that anchor's g side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The g side is looked up because the piece sits to the anchor's
                                ' left, for example "coul12_3g".
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The target spot is the anchor's Left minus 30 at the same Top,
                                ' ±10 pixels. An anchor at Left 200 gives a target of 170, so a
                                ' drop at Left 163 (difference -7) snaps and a drop at 159 does
                                ' not.
                                If triangle52_6.Top - ctrl.Top <= 10 And triangle52_6.Top - ctrl.Top >= -10 And (triangle52_6.Left - (ctrl.Left - 30) <= 10 And triangle52_6.Left - (ctrl.Left - 30) >= -10) Then

                                    ' Only couleur 1 or 4 accept the piece on this side, a
                                    ' narrower set than the 1 to 4 allowed on a d side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"


                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_6.Top = ctrl.Top
                                        triangle52_6.Left = ctrl.Left - 30
                                        triangle52_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement, alongside
                                        ' trg2.
                                        gauche = 1

                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Second neighbour of placement 2 is a disabled piece exactly 30 pixels further left.
            ' Its d side is looked up, and any couleur 1 to 4 is accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()


                                    If triangle52_6.Left - 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"


                                            chiffrage()
                                            ' The value goes into chiffre3d, which placement 3
                                            ' also uses. Only one placement's block ever runs in a
                                            ' single call.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour of placement 2 is the same check as in placement 1: a piece 53
            ' pixels above with b colour 3 or 4. Its value lands in the shared chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()


                                    If triangle52_6.Top - 53 = ctrl3.Top And triangle52_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap check as after placement 1, run against the position
            ' placement 2 produced, or the unchanged drop position if nothing snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                    triangle52_6.Enabled = True
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    triangle52_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Form for placement 2 pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g and
            ' chiffre4b with chiffre1h. The sign, ordering, "/" and m-label rules are the same as
            ' for placement 1.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then

                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else

                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else

                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"


                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g

                        Else

                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then


                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else

                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g

                        Else

                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then

                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else

                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h


                        Else

                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"

                    End If
                End If
                ' The pairs are blanked and disabled exactly as for placement 1, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' Third placement, tried only when neither side placement snapped. The piece goes 53
        ' pixels below an odd-suffixed anchor and is matched against that anchor's b side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' The target is the anchor's Top plus 53 at the same Left, ±10
                                ' pixels. With the anchor at Top 100, a drop at Top 160 gives 160
                                ' - 100 - 53 = 7 and snaps to Top 153.
                                If triangle52_6.Top - ctrl.Top - 53 <= 10 And triangle52_6.Top - ctrl.Top - 53 >= -10 And (triangle52_6.Left - ctrl.Left <= 10 And triangle52_6.Left - ctrl.Left >= -10) Then

                                    ' Only couleur 3 or 4 accept the piece from below.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"


                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle52_6.Top = ctrl.Top + 53
                                        triangle52_6.Left = ctrl.Left
                                        triangle52_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Second neighbour of placement 3 is a piece 30 pixels to the left on the same row,
            ' read through its d side with couleur 1 to 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()


                                    If triangle52_6.Left - 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"


                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour of placement 3 is a piece 30 pixels to the right, read through its g
            ' side with couleur 1 or 4. Its value goes into chiffre4g rather than chiffre4b.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()


                                    If triangle52_6.Left + 30 = ctrl3.Left And triangle52_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"


                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap check again, against the position placement 3 produced.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                    triangle52_6.Enabled = True
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    triangle52_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Form for placement 3 pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and
            ' chiffre4g with chiffre1d. The other rules are the same as in the first two forms.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h

                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then

                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else

                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h

                    Else

                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"


                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else

                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then


                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else

                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else

                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then

                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else

                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d


                        Else

                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"

                    End If
                End If
                ' Missing pairs are blanked and disabled exactly as for the other placements,
                ' keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If


        ' No anchor matched in any of the three passes, so the piece returns to triangle52_1's
        ' position. Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_6.Top = triangle52_1.Top
            triangle52_6.Left = triangle52_1.Left
        End If

        ' The counter moves only when a placement reached the end of the handler. Every rejection
        ' above leaves through Exit Sub before this point, so a snap that was later undone is not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            ' The running total is shown in compteur, with the number converted to text on
            ' assignment.
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
