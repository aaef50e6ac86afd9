' Handles a mouse release over triangle57_1 by trying to snap it against a piece already placed on
' Panel1. When it snaps, it opens a new calculseul window listing the arithmetic pairs formed with
' the piece's neighbours. Three placements are tried in turn: to the right of an anchor, then to
' its left, then above it. Each placement is followed by lookups of the other neighbours at exact
' offsets of 30 pixels across and 53 pixels down. Colour keys built from control names go through
' couleur_triangle into couleur, and digit keys go through chiffrage into chiffred, chiffreg or
' chiffreh, so the key field must be set before each call. A rejected colour or an overlap with a
' placed piece sends triangle57_1 back to triangle57_2's position and ends the handler, while a
' successful snap disables the piece and raises compteurtriangle.
Option Strict Off
Option Explicit On

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over triangle57_1. Any button other than 1 or 2 still
    ''' runs all the snapping checks below; button 1 only adds the clearing of _mouseDown.
    ''' </summary>
    Private Sub triangle57_1_MouseUpEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_1.MouseUpEvent
        Dim Button As Short = eventArgs.button

        ' At most one of these three windows is created per release, one for each placement phase.
        ' Each is a fresh calculseul, and this handler never closes earlier ones.
        Dim retenue, retenue2, retenue3 As calculseul
        ' The right button hides triangle57_1 and brings triangle57_2 to the front in its place.
        ' The checks below do not run after a right release.
        If Button = 2 Then
            triangle57_1.Visible = False
            triangle57_2.Visible = True
            triangle57_2.BringToFront()
            Exit Sub


        End If
        ' Only a left release clears _mouseDown; the snap checks below run whatever the button.
        If Button = 1 Then
            _mouseDown = False

        End If

        ' These flags are form-level state, so they are zeroed on every release. trgN marks a snap
        ' in phase N (1 right of an anchor, 2 left of it, 3 above it), and trdN and trhN mark the
        ' second and third pairs found in that phase. The window-building blocks test these flags
        ' rather than rechecking positions.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed digits for triangle57_1's own left, right and lower edges, each paired
        ' with the facing digit of a neighbour. For example, a left anchor whose right digit is 4
        ' gives the first pair 4 and 1.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1b = 3

        ' Phase 1 scans every name triangleA_B, with A from 1 to 61 and B in 2, 4, 6, for a placed
        ' anchor so that triangle57_1 lies within 10 pixels of the spot 30 pixels to its right.
        ' Each name costs a full pass over Panel1.Controls, so the scan makes 183 passes whatever
        ' the board holds.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                triangle = "triangle" + a.ToString() + "_" + b.ToString
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. Only those whose Top is above
                        ' socle1.Top minus one piece height (triangle1_1.Height) can serve as
                        ' anchors; the neighbour lookups later have no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the "triangle" prefix, so triangle12_4
                            ' yields the key coul12_4d. The trailing d, g or h picks which edge of
                            ' that control is looked up, and couleur is tested only after
                            ' couleur_triangle runs on couleur1.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Tolerance window: with ctrl at Left 100, Top 200 and triangle57_1 at
                            ' Left 135, Top 195, the differences are 5 and -5, both within ±10, so
                            ' the piece snaps to Left 130, Top 200.
                            If (triangle57_1.Top - ctrl.Top <= 10) And (triangle57_1.Top - ctrl.Top >= -10) And ((triangle57_1.Left - (ctrl.Left + 30) <= 10) And (triangle57_1.Left - (ctrl.Left + 30) >= -10)) Then
                                ' For this right-of-anchor placement, couleur values 1 to 4 are
                                ' all accepted; any other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and leaves the anchor's right-edge
                                    ' digit in chiffred. It is copied to chiffre2d right away
                                    ' because later lookups in this handler call chiffrage again.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle57_1.Top = ctrl.Top
                                    triangle57_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle57_1 as placed, the same test every
                                    ' scan here applies to other pieces. This is why the overlap
                                    ' scans must skip triangle57_1 by name.
                                    triangle57_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near anchor with a rejected colour ends the handler at
                                    ' once, so no other anchor is tried and no window opens.
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next
            Next b
        Next a


        ' Right neighbour of the snapped piece: a placed control whose Left is exactly 30 more and
        ' whose Top is equal. It is read by its left-edge key (g), and only couleur 3 or 4 is
        ' accepted.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + c.ToString() + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' With triangle57_1 at Left 130, Top 200, only a placed control at
                                ' Left 160, Top 200 matches; no tolerance applies here.
                                If (triangle57_1.Left + 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejected neighbour undoes the snap completely. The
                                        ' position returns to triangle57_2 and Enabled is set back
                                        ' to True, since the piece was disabled when it snapped.
                                        triangle57_1.Top = triangle57_2.Top
                                        triangle57_1.Left = triangle57_2.Left
                                        triangle57_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next d
            Next c

        End If

        ' Lower neighbour: a placed control exactly 53 pixels lower at the same Left, read by its
        ' h key and accepted only for couleur 2 or 4. A match sets trh1 and keeps the digit in
        ' chiffre4h for pairing with chiffre1b.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + f.ToString() + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' At Top 200 and Left 130, the lower neighbour must sit at exactly
                                ' Top 253, Left 130.
                                If (triangle57_1.Top + 53 = ctrl3.Top And triangle57_1.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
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
                Next g
            Next f

        End If
        ' This overlap check runs whether or not phase 1 snapped. A placed control with an odd
        ' suffix (1, 3, 5) sitting exactly on triangle57_1's position means the spot is taken. The
        ' piece is then re-enabled and sent back, and the handler ends before any window opens.
        ' Because the check runs before phase 2, an exact overlap at the release point also stops
        ' phases 2 and 3.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString() + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle57_1 is excluded by name: its own suffix is odd and, once
                            ' snapped, it is disabled and would always match its own position.
                            If (triangle57_1.Top = ctrl4.Top) And (triangle57_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle57_1" Then
                                triangle57_1.Enabled = True
                                triangle57_1.Top = triangle57_2.Top
                                triangle57_1.Left = triangle57_2.Left
                                triangle57_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' Builds the phase-1 window. The first pair is always filled, and the second and third
        ' only when trd1 or trh1 is set. chiffre2d, chiffre3g and chiffre4h are form-level and
        ' keep values from earlier releases, so the flags alone decide what is shown.
        If trg1 = 1 Then

            ' The window is shown before its fields are filled, so the labels are set on an
            ' already visible form.
            retenue = New calculseul
            retenue.Show()
            ' operation picks the sign. With 1 (addition), the neighbour's digit goes first; with
            ' 2 and 4 the larger digit goes first; with 3 the order is random. Values outside 1 to
            ' 4 leave chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                retenue.chiffre1.Text = chiffre2d
                retenue.chiffre2.Text = chiffre1g
                retenue.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction never puts the smaller digit first. For example, chiffre2d 5 against
                ' chiffre1g 1 shows 5 - 1, while chiffre2d 0 takes the Else branch and shows 1 -
                ' 0.
                If chiffre2d > chiffre1g Then
                    retenue.chiffre1.Text = chiffre2d
                    retenue.chiffre2.Text = chiffre1g
                Else
                    retenue.chiffre1.Text = chiffre1g
                    retenue.chiffre2.Text = chiffre2d
                End If
                retenue.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. A draw of 0.7 gives 2.4, hence 2, which puts this piece's
                ' digit first. Randomize reseeds from the timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    retenue.chiffre1.Text = chiffre2d
                    retenue.chiffre2.Text = chiffre1g
                Else
                    retenue.chiffre1.Text = chiffre1g
                    retenue.chiffre2.Text = chiffre2d
                End If
                retenue.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger digit first; when both digits are equal the Else
                ' branch runs, and the order makes no difference.
                If chiffre2d > chiffre1g Then
                    retenue.chiffre1.Text = chiffre2d
                    retenue.chiffre2.Text = chiffre1g
                Else
                    retenue.chiffre1.Text = chiffre1g
                    retenue.chiffre2.Text = chiffre2d
                End If
                retenue.signe1.Text = ":"
            End If
            ' Second pair: the right neighbour's left digit chiffre3g against this piece's right
            ' digit chiffre1d, with the same ordering rules as the first pair.
            If trd1 = 1 Then
                If operation = 1 Then
                    retenue.chiffre3.Text = chiffre3g
                    retenue.chiffre4.Text = chiffre1d
                    retenue.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre1d fixed at 6, chiffre3g comes first only when it exceeds 6;
                    ' otherwise the pair reads 6 then chiffre3g.
                    If chiffre3g > chiffre1d Then
                        retenue.chiffre3.Text = chiffre3g
                        retenue.chiffre4.Text = chiffre1d
                    Else
                        retenue.chiffre3.Text = chiffre1d
                        retenue.chiffre4.Text = chiffre3g
                    End If
                    retenue.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each pair draws its own coin flip, so the pairs of one window can be ordered
                    ' differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        retenue.chiffre3.Text = chiffre3g
                        retenue.chiffre4.Text = chiffre1d
                    Else
                        retenue.chiffre3.Text = chiffre1d
                        retenue.chiffre4.Text = chiffre3g
                    End If
                    retenue.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        retenue.chiffre3.Text = chiffre3g
                        retenue.chiffre4.Text = chiffre1d
                    Else
                        retenue.chiffre3.Text = chiffre1d
                        retenue.chiffre4.Text = chiffre3g
                    End If
                    retenue.signe2.Text = ":"
                End If
            End If

            ' Third pair: the lower neighbour's digit chiffre4h against this piece's lower digit
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    retenue.chiffre5.Text = chiffre4h
                    retenue.chiffre6.Text = chiffre1b
                    retenue.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        retenue.chiffre5.Text = chiffre4h
                        retenue.chiffre6.Text = chiffre1b
                    Else
                        retenue.chiffre5.Text = chiffre1b
                        retenue.chiffre6.Text = chiffre4h
                    End If
                    retenue.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        retenue.chiffre5.Text = chiffre4h
                        retenue.chiffre6.Text = chiffre1b
                    Else
                        retenue.chiffre5.Text = chiffre1b
                        retenue.chiffre6.Text = chiffre4h
                    End If
                    retenue.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        retenue.chiffre5.Text = chiffre4h
                        retenue.chiffre6.Text = chiffre1b
                    Else
                        retenue.chiffre5.Text = chiffre1b
                        retenue.chiffre6.Text = chiffre4h
                    End If
                    retenue.signe3.Text = ":"
                End If
            End If
            ' Missing pairs are filled with "/" and their result boxes are disabled so nothing can
            ' be typed there.
            If trd1 = 0 Then
                retenue.chiffre3.Text = "/"
                retenue.chiffre4.Text = "/"
                retenue.resultat2.Text = "/"
                retenue.resultat2.Enabled = False

            End If
            ' The lower pair is handled the same way when no lower neighbour was found.
            If trh1 = 0 Then
                retenue.chiffre5.Text = "/"
                retenue.chiffre6.Text = "/"
                retenue.resultat3.Text = "/"
                retenue.resultat3.Enabled = False

            End If
            ' The total box is disabled only when both extra pairs are missing, that is, when the
            ' window holds a single pair.
            If trd1 = 0 And trh1 = 0 Then
                retenue.total.Text = "/"
                retenue.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each shown pair gets nombrechiffre followed by " x" in
            ' its two m labels; nombrechiffre 3 gives "3 x". Labels of missing pairs are left as
            ' they were.
            If chiffremultiple = 1 Then
                retenue.m1.Text = nombrechiffre & " " & "x"
                retenue.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    retenue.m3.Text = nombrechiffre & " " & "x"
                    retenue.m4.Text = nombrechiffre & " " & "x"

                End If
                If trh1 = 1 Then
                    retenue.m5.Text = nombrechiffre & " " & "x"
                    retenue.m6.Text = nombrechiffre & " " & "x"

                End If
            End If

        End If

        ' Phase 2 runs only when phase 1 did not snap. It looks for an anchor so that triangle57_1
        ' lies within 10 pixels of the spot 30 pixels to its left, reading the anchor's left-edge
        ' key (g), which must give couleur 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString() + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' With ctrl at Left 100, the target Left is 70. A release at Left
                                ' 62 gives a difference of -8 and snaps, while Left 58 gives -12
                                ' and does not.
                                If (triangle57_1.Top - ctrl.Top <= 10) And (triangle57_1.Top - ctrl.Top >= -10) And (triangle57_1.Left - (ctrl.Left - 30) <= 10) And (triangle57_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_1.Top = ctrl.Top
                                        triangle57_1.Left = ctrl.Left - 30
                                        triangle57_1.Enabled = False
                                        trg2 = 1
                                        ' This handler sets gauche but never reads or clears it.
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
                Next b
            Next a
            ' Left neighbour of the phase-2 piece: a placed control exactly 30 pixels further left
            ' at the same Top. It is read by its right-edge key (d) with couleur 1 to 4 accepted,
            ' and its digit goes to chiffre3d for pairing with chiffre1g.
            If trg2 = 1 Then


                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle57_1.Left - 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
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
                    Next d
                Next c

            End If

            ' Lower-neighbour check, identical to phase 1's and sharing chiffre4h: 53 pixels down
            ' at the same Left, couleur 2 or 4 only.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle57_1.Top + 53 = ctrl3.Top And triangle57_1.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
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
                    Next g
                Next f

            End If
            ' This repeats the overlap check against the phase-2 position. It also runs when phase
            ' 2 did not snap, testing the release position again before phase 3.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle57_1.Top = ctrl4.Top) And (triangle57_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle57_1" Then
                                    triangle57_1.Enabled = True
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    triangle57_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Phase-2 window: the anchor lies to the right, so its left digit chiffre2g pairs with
            ' this piece's right digit chiffre1d, and the left neighbour's chiffre3d pairs with
            ' chiffre1g.
            If trg2 = 1 Then

                retenue2 = New calculseul
                retenue2.Show()
                If operation = 1 Then
                    retenue2.chiffre1.Text = chiffre2g
                    retenue2.chiffre2.Text = chiffre1d
                    retenue2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' chiffre2g 4 against chiffre1d 6 takes the Else branch and shows 6 - 4.
                    If chiffre2g > chiffre1d Then
                        retenue2.chiffre1.Text = chiffre2g
                        retenue2.chiffre2.Text = chiffre1d
                    Else
                        retenue2.chiffre1.Text = chiffre1d
                        retenue2.chiffre2.Text = chiffre2g
                    End If
                    retenue2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip as in phase 1, drawn separately for this pair.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        retenue2.chiffre1.Text = chiffre2g
                        retenue2.chiffre2.Text = chiffre1d
                    Else
                        retenue2.chiffre1.Text = chiffre1d
                        retenue2.chiffre2.Text = chiffre2g
                    End If
                    retenue2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        retenue2.chiffre1.Text = chiffre2g
                        retenue2.chiffre2.Text = chiffre1d
                    Else
                        retenue2.chiffre1.Text = chiffre1d
                        retenue2.chiffre2.Text = chiffre2g
                    End If
                    retenue2.signe1.Text = ":"
                End If
                ' Second pair of the phase-2 window, built only when a left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        retenue2.chiffre3.Text = chiffre3d
                        retenue2.chiffre4.Text = chiffre1g
                        retenue2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            retenue2.chiffre3.Text = chiffre3d
                            retenue2.chiffre4.Text = chiffre1g
                        Else
                            retenue2.chiffre3.Text = chiffre1g
                            retenue2.chiffre4.Text = chiffre3d
                        End If
                        retenue2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            retenue2.chiffre3.Text = chiffre3d
                            retenue2.chiffre4.Text = chiffre1g
                        Else
                            retenue2.chiffre3.Text = chiffre1g
                            retenue2.chiffre4.Text = chiffre3d
                        End If
                        retenue2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            retenue2.chiffre3.Text = chiffre3d
                            retenue2.chiffre4.Text = chiffre1g
                        Else
                            retenue2.chiffre3.Text = chiffre1g
                            retenue2.chiffre4.Text = chiffre3d
                        End If
                        retenue2.signe2.Text = ":"

                    End If
                End If
                ' Third pair uses chiffre4h and chiffre1b, as in the phase-1 window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        retenue2.chiffre5.Text = chiffre4h
                        retenue2.chiffre6.Text = chiffre1b
                        retenue2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            retenue2.chiffre5.Text = chiffre4h
                            retenue2.chiffre6.Text = chiffre1b
                        Else
                            retenue2.chiffre5.Text = chiffre1b
                            retenue2.chiffre6.Text = chiffre4h
                        End If
                        retenue2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            retenue2.chiffre5.Text = chiffre4h
                            retenue2.chiffre6.Text = chiffre1b
                        Else
                            retenue2.chiffre5.Text = chiffre1b
                            retenue2.chiffre6.Text = chiffre4h
                        End If
                        retenue2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            retenue2.chiffre5.Text = chiffre4h
                            retenue2.chiffre6.Text = chiffre1b
                        Else
                            retenue2.chiffre5.Text = chiffre1b
                            retenue2.chiffre6.Text = chiffre4h
                        End If
                        retenue2.signe3.Text = ":"
                    End If
                End If
                ' Placeholders for missing pairs, filled as in the phase-1 window.
                If trd2 = 0 Then
                    retenue2.chiffre3.Text = "/"
                    retenue2.chiffre4.Text = "/"
                    retenue2.resultat2.Text = "/"
                    retenue2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    retenue2.chiffre5.Text = "/"
                    retenue2.chiffre6.Text = "/"
                    retenue2.resultat3.Text = "/"
                    retenue2.resultat3.Enabled = False
                End If
                ' As before, total is disabled only when the window holds the first pair alone.
                If trd2 = 0 And trh2 = 0 Then
                    retenue2.total.Text = "/"
                    retenue2.total.Enabled = False
                End If
                ' Multiplier prefixes go only on the pairs this window actually shows.
                If chiffremultiple = 1 Then
                    retenue2.m1.Text = nombrechiffre & " " & "x"
                    retenue2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        retenue2.m3.Text = nombrechiffre & " " & "x"
                        retenue2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        retenue2.m5.Text = nombrechiffre & " " & "x"
                        retenue2.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If
            End If
        End If
        ' Phase 3 runs only when neither earlier phase snapped. triangle57_1 is placed 53 pixels
        ' above an anchor at the same Left, reading the anchor's h key with only couleur 2 or 4
        ' accepted.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString() + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' With ctrl at Top 300, the target Top is 247. A release at Top
                                ' 250 gives 250 - 300 + 53 = 3, within ±10, so the piece snaps to
                                ' Top 247 and the anchor's Left.
                                If (triangle57_1.Top - ctrl.Top + 53 <= 10) And (triangle57_1.Top - ctrl.Top + 53 >= -10) And (triangle57_1.Left - ctrl.Left <= 10) And (triangle57_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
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
                Next b
            Next a

            ' Left neighbour of the phase-3 piece, 30 pixels left at the same Top, read by its d
            ' key into chiffre3d for pairing with chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle57_1.Left - 30 = ctrl2.Left And triangle57_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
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
                    Next d
                Next c

            End If
            ' Right neighbour of the phase-3 piece, 30 pixels right at the same Top, searched by
            ' its g key and accepted only for couleur 3 or 4.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle57_1.Left + 30 = ctrl3.Left And triangle57_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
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
                    Next g
                Next f

            End If

            ' Overlap check for the phase-3 position, the same as after the earlier phases.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle57_1.Top = ctrl4.Top) And (triangle57_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle57_1" Then
                                    triangle57_1.Enabled = True
                                    triangle57_1.Top = triangle57_2.Top
                                    triangle57_1.Left = triangle57_2.Left
                                    triangle57_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Phase-3 window: the anchor below gives chiffre2h, which is paired with this piece's
            ' lower digit chiffre1b.
            If trg3 = 1 Then

                retenue3 = New calculseul
                retenue3.Show()
                ' The sign and ordering rules follow operation exactly as in the phase-1 window.
                If operation = 1 Then
                    retenue3.chiffre1.Text = chiffre2h
                    retenue3.chiffre2.Text = chiffre1b
                    retenue3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        retenue3.chiffre1.Text = chiffre2h
                        retenue3.chiffre2.Text = chiffre1b
                    Else
                        retenue3.chiffre1.Text = chiffre1b
                        retenue3.chiffre2.Text = chiffre2h
                    End If
                    retenue3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        retenue3.chiffre1.Text = chiffre2h
                        retenue3.chiffre2.Text = chiffre1b
                    Else
                        retenue3.chiffre1.Text = chiffre1b
                        retenue3.chiffre2.Text = chiffre2h
                    End If
                    retenue3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        retenue3.chiffre1.Text = chiffre2h
                        retenue3.chiffre2.Text = chiffre1b
                    Else
                        retenue3.chiffre1.Text = chiffre1b
                        retenue3.chiffre2.Text = chiffre2h
                    End If
                    retenue3.signe1.Text = ":"
                End If
                ' Second pair: the left neighbour's chiffre3d against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        retenue3.chiffre3.Text = chiffre3d
                        retenue3.chiffre4.Text = chiffre1g
                        retenue3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            retenue3.chiffre3.Text = chiffre3d
                            retenue3.chiffre4.Text = chiffre1g
                        Else
                            retenue3.chiffre3.Text = chiffre1g
                            retenue3.chiffre4.Text = chiffre3d
                        End If
                        retenue3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            retenue3.chiffre3.Text = chiffre3d
                            retenue3.chiffre4.Text = chiffre1g
                        Else
                            retenue3.chiffre3.Text = chiffre1g
                            retenue3.chiffre4.Text = chiffre3d
                        End If
                        retenue3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        ' With chiffre1g fixed at 1, chiffre3d comes first whenever it exceeds 1.
                        If chiffre3d > chiffre1g Then
                            retenue3.chiffre3.Text = chiffre3d
                            retenue3.chiffre4.Text = chiffre1g
                        Else
                            retenue3.chiffre3.Text = chiffre1g
                            retenue3.chiffre4.Text = chiffre3d
                        End If
                        retenue3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        retenue3.chiffre5.Text = chiffre4h
                        retenue3.chiffre6.Text = chiffre1b
                        retenue3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            retenue3.chiffre5.Text = chiffre4h
                            retenue3.chiffre6.Text = chiffre1b
                        Else
                            retenue3.chiffre5.Text = chiffre1b
                            retenue3.chiffre6.Text = chiffre4h
                        End If
                        retenue3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            retenue3.chiffre5.Text = chiffre4h
                            retenue3.chiffre6.Text = chiffre1b
                        Else
                            retenue3.chiffre5.Text = chiffre1b
                            retenue3.chiffre6.Text = chiffre4h
                        End If
                        retenue3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            retenue3.chiffre5.Text = chiffre4h
                            retenue3.chiffre6.Text = chiffre1b
                        Else
                            retenue3.chiffre5.Text = chiffre1b
                            retenue3.chiffre6.Text = chiffre4h
                        End If
                        retenue3.signe3.Text = ":"
                    End If
                End If
                ' Placeholders for missing pairs, filled as in the other windows.
                If trd3 = 0 Then
                    retenue3.chiffre3.Text = "/"
                    retenue3.chiffre4.Text = "/"
                    retenue3.resultat2.Text = "/"
                    retenue3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    retenue3.chiffre5.Text = "/"
                    retenue3.chiffre6.Text = "/"
                    retenue3.resultat3.Text = "/"
                    retenue3.resultat3.Enabled = False
                End If
                ' total is disabled only when neither extra pair was found.
                If trd3 = 0 And trh3 = 0 Then
                    retenue3.total.Text = "/"
                    retenue3.total.Enabled = False
                End If
                ' Multiplier prefixes, added as in the other windows.
                If chiffremultiple = 1 Then
                    retenue3.m1.Text = nombrechiffre & " " & "x"
                    retenue3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        retenue3.m3.Text = nombrechiffre & " " & "x"
                        retenue3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        retenue3.m5.Text = nombrechiffre & " " & "x"
                        retenue3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' compteurtriangle counts successful snaps. Phases 2 and 3 run only when the earlier ones
        ' did not snap, so at most one flag is set and the count rises by exactly 1 per snapping
        ' release.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' With Option Strict Off, the number is converted to text implicitly for the label.
            compteur.Text = compteurtriangle
        End If
        ' When no phase snapped, the piece goes back to triangle57_2's position instead of staying
        ' where it was released.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_1.Top = triangle57_2.Top
            triangle57_1.Left = triangle57_2.Left

        End If
    End Sub
End Class
