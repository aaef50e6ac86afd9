' Handles releasing the triangle52_1 piece on the jeua4 form. A right click hands over to
' triangle52_2. Any other release tries to fit the piece against pieces already fixed on Panel1.
' Three placements are tried in a fixed order, each only when the earlier ones found no anchor: to
' the right of an anchor, to its left, then on top of it. Edge colours read through
' couleur_triangle must match, and edge numbers read through chiffrage are paired with this
' piece's own numbers. A good fit locks the piece, opens a calculseul window with up to three
' operations and raises the placed-piece counter. A clash sends the piece back to where
' triangle52_2 sits.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler shares form-level state with couleur_triangle and chiffrage. Before each call it
    ''' writes a lookup key into couleur1 or chiffre, then reads the answer back from couleur,
    ''' chiffred, chiffreg or chiffreh. The trg flags record whether each attempt found an anchor,
    ''' trd whether a side neighbour matched, and trh whether a neighbour below matched. These flags
    ''' decide which later blocks run and which rows of the calculseul window are filled.
    ''' </summary>
    Private Sub triangle52_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle52_1.MouseUpEvent

        ' A right click swaps to the other orientation. The rest of the handler does not run for
        ' this piece afterwards.
        If e.button = 2 Then
            triangle52_1.Visible = False
            triangle52_2.Visible = True
            ' BringToFront keeps the swapped-in piece above its sibling controls so it is the one
            ' that receives the next mouse action.
            triangle52_2.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only on a left release. A release with another button that is not
        ' the right one leaves the drag state alone but still runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags go back to zero on every release, so nothing from an earlier drop leaks
        ' into this one. The later gates, such as trg1 = 0 before the second attempt, depend on
        ' this reset.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers. Each is paired with a neighbour's number when
        ' the calculation window is filled, for example chiffre1g = 2 with the anchor's d value in
        ' the first attempt.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1b = 6

        ' First attempt: find an anchor for the piece to sit to the right of. Candidate names are
        ' built as triangle<a>_<b>, with a from 1 to 61 and b in 2, 4, 6. Each name is found by
        ' scanning every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, and only those whose Top is more
                        ' than one piece height (triangle1_1.Height) above socle1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for
                            ' triangle14_4 the key becomes coul14_4d. couleur_triangle reads
                            ' couleur1 and leaves its answer in couleur, which is computed before
                            ' the position test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts when the piece is within 10 pixels, either way, of
                            ' the spot 30 pixels right of the anchor at the same height. Example:
                            ' an anchor at Left 100, Top 200 and a release at Left 137, Top 195
                            ' give offsets 7 and -5, so the piece matches and snaps to Left 130,
                            ' Top 200.
                            If triangle52_1.Top - ctrl.Top <= 10 And triangle52_1.Top - ctrl.Top >= -10 _
                                And triangle52_1.Left - (ctrl.Left + 30) <= 10 And triangle52_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any colour code from 1 to 4 on the anchor's d side is accepted.
                                ' Any other code ends the whole release: the piece goes back to
                                ' triangle52_2's position, no window opens and the counter does
                                ' not move.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage uses the same key pattern through chiffre and
                                    ' returns the number in chiffred. That number is kept as
                                    ' chiffre2d for row one of the calculation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece is snapped to the exact offset because the
                                    ' neighbour checks below compare positions with = and no
                                    ' tolerance.
                                    triangle52_1.Top = ctrl.Top
                                    triangle52_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Being disabled is
                                    ' also how this handler recognises anchors and neighbours
                                    ' among the other pieces.
                                    triangle52_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Once an anchor is found, look for a placed piece exactly 30 pixels further right at the
        ' same Top; its g side must show colour 3 or 4. Unlike the anchor search, this check has
        ' no socle1 height limit. If there is no piece there, trd1 simply stays 0.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality is exact here because the piece has just been snapped,
                                ' so a neighbour even one pixel off is not seen.
                                If triangle52_1.Left + 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the snap. The
                                        ' piece returns to triangle52_2's spot and is enabled
                                        ' again so it can be dragged anew.
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        triangle52_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The same test is run for a piece directly below: its Top must be exactly 53 greater, its
        ' Left equal, and its h side must show colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle52_1.Top + 53 = ctrl3.Top And triangle52_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        triangle52_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check covers the odd-suffixed pieces (1, 3, 5). If a placed one sits at
        ' exactly this piece's Top and Left, the drop is refused before any window opens or the
        ' counter moves. It runs whether or not an anchor was found, so an unsnapped piece is
        ' tested at its raw release position.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the piece matching itself, since triangle52_1
                            ' has an odd suffix and is disabled once snapped.
                            If triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left And ctrl4.Name <> "triangle52_1" Then

                                triangle52_1.Enabled = True
                                triangle52_1.Top = triangle52_2.Top
                                triangle52_1.Left = triangle52_2.Left
                                triangle52_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This builds the window for the first attempt. Row one always pairs the anchor's
        ' chiffre2d with this piece's chiffre1g. Rows two and three are filled only when their
        ' neighbour flag is set.
        If trg1 = 1 Then
            ' A new calculseul window is created on every successful drop; nothing in this handler
            ' closes an earlier one.
            Dim zoom As New calculseul

            zoom.Show()
            ' operation picks the sign. 1 adds in a fixed order. 2 and 4 put whichever value
            ' compares greater first, with ties taking the Else order. 3 multiplies, with the
            ' order chosen at random.
            If operation = 1 Then
                zoom.chiffre1.Text = chiffre2d
                zoom.chiffre2.Text = chiffre1g
                zoom.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' Example: with chiffre2d at 5 and chiffre1g at 2 the row reads 5 - 2; with
                ' chiffre2d at 1 it reads 2 - 1.
                If chiffre2d > chiffre1g Then
                    zoom.chiffre1.Text = chiffre2d
                    zoom.chiffre2.Text = chiffre1g
                Else
                    zoom.chiffre1.Text = chiffre1g
                    zoom.chiffre2.Text = chiffre2d
                End If
                zoom.signe1.Text = "-"
            ElseIf (operation = 3) Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. For Rnd = 0.7 it
                ' gives Int(2.4) = 2, and the operands are swapped. Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    zoom.chiffre1.Text = chiffre2d
                    zoom.chiffre2.Text = chiffre1g
                Else
                    zoom.chiffre1.Text = chiffre1g
                    zoom.chiffre2.Text = chiffre2d
                End If
                zoom.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division also puts the greater value first, so the values 2 and 6 give the row 6
                ' : 2.
                If chiffre2d > chiffre1g Then
                    zoom.chiffre1.Text = chiffre2d
                    zoom.chiffre2.Text = chiffre1g
                Else
                    zoom.chiffre1.Text = chiffre1g
                    zoom.chiffre2.Text = chiffre2d
                End If
                zoom.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's chiffre3g with this piece's chiffre1d under
            ' the same operator rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    zoom.chiffre3.Text = chiffre3g
                    zoom.chiffre4.Text = chiffre1d
                    zoom.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre3g > chiffre1d Then
                        zoom.chiffre3.Text = chiffre3g
                        zoom.chiffre4.Text = chiffre1d
                    Else
                        zoom.chiffre3.Text = chiffre1d
                        zoom.chiffre4.Text = chiffre3g
                    End If
                    zoom.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    ' The order for this row is drawn independently of row one, so the two rows
                    ' can come out in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        zoom.chiffre3.Text = chiffre3g
                        zoom.chiffre4.Text = chiffre1d
                    Else
                        zoom.chiffre3.Text = chiffre1d
                        zoom.chiffre4.Text = chiffre3g
                    End If
                    zoom.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre3g > chiffre1d Then
                        zoom.chiffre3.Text = chiffre3g
                        zoom.chiffre4.Text = chiffre1d
                    Else
                        zoom.chiffre3.Text = chiffre1d
                        zoom.chiffre4.Text = chiffre3g
                    End If
                    zoom.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    zoom.chiffre5.Text = chiffre4h
                    zoom.chiffre6.Text = chiffre1b
                    zoom.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre4h > chiffre1b Then
                        zoom.chiffre5.Text = chiffre4h
                        zoom.chiffre6.Text = chiffre1b
                    Else
                        zoom.chiffre5.Text = chiffre1b
                        zoom.chiffre6.Text = chiffre4h
                    End If
                    zoom.signe3.Text = "-"
                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        zoom.chiffre5.Text = chiffre4h
                        zoom.chiffre6.Text = chiffre1b
                    Else
                        zoom.chiffre5.Text = chiffre1b
                        zoom.chiffre6.Text = chiffre4h
                    End If
                    zoom.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre4h > chiffre1b Then
                        zoom.chiffre5.Text = chiffre4h
                        zoom.chiffre6.Text = chiffre1b
                    Else
                        zoom.chiffre5.Text = chiffre1b
                        zoom.chiffre6.Text = chiffre4h
                    End If
                    zoom.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour is shown as / and its result box is disabled so no answer
            ' can be typed there.
            If trd1 = 0 Then
                zoom.chiffre3.Text = "/"
                zoom.chiffre4.Text = "/"
                zoom.resultat2.Text = "/"
                zoom.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                zoom.chiffre5.Text = "/"
                zoom.chiffre6.Text = "/"
                zoom.resultat3.Text = "/"
                zoom.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, so a lone row-one
            ' answer has no total to fill.
            If trd1 = 0 And trh1 = 0 Then
                zoom.total.Text = "/"
                zoom.total.Enabled = False
            End If
            ' When chiffremultiple is 1, operand labels get a prefix built from nombrechiffre; for
            ' example, nombrechiffre = 3 shows "3 x". m1 and m2 are always set, while m3 to m6 are
            ' set only for rows that have a neighbour.
            If chiffremultiple = 1 Then
                zoom.m1.Text = nombrechiffre & " x"
                zoom.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    zoom.m3.Text = nombrechiffre & " x"
                    zoom.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    zoom.m5.Text = nombrechiffre & " x"
                    zoom.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If
        ' Second attempt, run only when the first found no anchor. The piece should sit 30 pixels
        ' left of the anchor, whose g side must show colour 3 or 4. The anchor's number is kept in
        ' chiffre2g and pairs with this piece's chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Anchors again must be disabled and lie more than one piece height
                            ' above socle1.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 pixels left of the anchor. An anchor at Left
                                ' 100 and a release at Left 64 give 64 - 70 = -6, which is within
                                ' 10, so the piece snaps to Left 70.
                                If triangle52_1.Top - ctrl.Top <= 10 And triangle52_1.Top - ctrl.Top >= -10 _
                                    And triangle52_1.Left - (ctrl.Left - 30) <= 10 And triangle52_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        ' The exact snap lets the following neighbour checks use
                                        ' plain equality.
                                        triangle52_1.Top = ctrl.Top
                                        triangle52_1.Left = ctrl.Left - 30
                                        triangle52_1.Enabled = False
                                        trg2 = 1
                                        ' Only this attempt sets gauche to 1, and it is not among
                                        ' the flags reset at the start of the handler.
                                        gauche = 1

                                    Else
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a neighbour exactly 30 pixels further left at the same Top. Its d side
            ' accepts any colour from 1 to 4, and its number chiffre3d pairs with chiffre1g in row
            ' two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_1.Left - 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This lower-neighbour check works as in the first attempt but records its result in
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle52_1.Top + 53 = ctrl3.Top And triangle52_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap refusal as in the first attempt. It also runs when trg2 is
            ' 0.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left And ctrl4.Name <> "triangle52_1" Then

                                    triangle52_1.Enabled = True
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    triangle52_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second attempt. Row one is chiffre2g with chiffre1d, row two is
            ' chiffre3d with chiffre1g, and row three is chiffre4h with chiffre1b, all under the
            ' same operator rules.
            If trg2 = 1 Then
                Dim zoom As New calculseul

                zoom.Show()
                If operation = 1 Then
                    zoom.chiffre1.Text = chiffre2g
                    zoom.chiffre2.Text = chiffre1d
                    zoom.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre2g > chiffre1d Then
                        zoom.chiffre1.Text = chiffre2g
                        zoom.chiffre2.Text = chiffre1d
                    Else
                        zoom.chiffre1.Text = chiffre1d
                        zoom.chiffre2.Text = chiffre2g
                    End If
                    zoom.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        zoom.chiffre1.Text = chiffre2g
                        zoom.chiffre2.Text = chiffre1d
                    Else
                        zoom.chiffre1.Text = chiffre1d
                        zoom.chiffre2.Text = chiffre2g
                    End If
                    zoom.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2g > chiffre1d Then
                        zoom.chiffre1.Text = chiffre2g
                        zoom.chiffre2.Text = chiffre1d
                    Else
                        zoom.chiffre1.Text = chiffre1d
                        zoom.chiffre2.Text = chiffre2g
                    End If
                    zoom.signe1.Text = ":"
                End If
                If trd2 = 1 Then

                    If operation = 1 Then
                        zoom.chiffre3.Text = chiffre3d
                        zoom.chiffre4.Text = chiffre1g
                        zoom.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre3d > chiffre1g Then
                            zoom.chiffre3.Text = chiffre3d
                            zoom.chiffre4.Text = chiffre1g
                        Else
                            zoom.chiffre3.Text = chiffre1g
                            zoom.chiffre4.Text = chiffre3d
                        End If
                        zoom.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            zoom.chiffre3.Text = chiffre3d
                            zoom.chiffre4.Text = chiffre1g
                        Else
                            zoom.chiffre3.Text = chiffre1g
                            zoom.chiffre4.Text = chiffre3d
                        End If
                        zoom.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre3d > chiffre1g Then
                            zoom.chiffre3.Text = chiffre3d
                            zoom.chiffre4.Text = chiffre1g
                        Else
                            zoom.chiffre3.Text = chiffre1g
                            zoom.chiffre4.Text = chiffre3d
                        End If
                        zoom.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        zoom.chiffre5.Text = chiffre4h
                        zoom.chiffre6.Text = chiffre1b
                        zoom.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre4h > chiffre1b Then
                            zoom.chiffre5.Text = chiffre4h
                            zoom.chiffre6.Text = chiffre1b
                        Else
                            zoom.chiffre5.Text = chiffre1b
                            zoom.chiffre6.Text = chiffre4h
                        End If
                        zoom.signe3.Text = "-"
                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            zoom.chiffre5.Text = chiffre4h
                            zoom.chiffre6.Text = chiffre1b
                        Else
                            zoom.chiffre5.Text = chiffre1b
                            zoom.chiffre6.Text = chiffre4h
                        End If
                        zoom.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre4h > chiffre1b Then
                            zoom.chiffre5.Text = chiffre4h
                            zoom.chiffre6.Text = chiffre1b
                        Else
                            zoom.chiffre5.Text = chiffre1b
                            zoom.chiffre6.Text = chiffre4h
                        End If
                        zoom.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    zoom.chiffre3.Text = "/"
                    zoom.chiffre4.Text = "/"
                    zoom.resultat2.Text = "/"
                    zoom.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    zoom.chiffre5.Text = "/"
                    zoom.chiffre6.Text = "/"
                    zoom.resultat3.Text = "/"
                    zoom.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    zoom.total.Text = "/"
                    zoom.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    zoom.m1.Text = nombrechiffre & " x"
                    zoom.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        zoom.m3.Text = nombrechiffre & " x"
                        zoom.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        zoom.m5.Text = nombrechiffre & " x"
                        zoom.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' Third attempt, run only when neither side placement matched. The piece goes on top of
        ' the anchor, 53 pixels higher at the same Left, and the anchor's h side must show colour
        ' 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 makes the target the anchor's Top minus 53. Example:
                                ' an anchor at Top 200 and a release at Top 150 with the same Left
                                ' give 150 - 200 + 53 = 3, within 10, so the piece snaps to Top
                                ' 147.
                                If triangle52_1.Top - ctrl.Top + 53 <= 10 And triangle52_1.Top - ctrl.Top + 53 >= -10 _
                                    And triangle52_1.Left - ctrl.Left <= 10 And triangle52_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snapping Top to exactly ctrl.Top - 53 lets the side
                                        ' checks below use exact equality.
                                        triangle52_1.Top = ctrl.Top - 53
                                        triangle52_1.Left = ctrl.Left
                                        triangle52_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_1.Top = triangle52_2.Top
                                        triangle52_1.Left = triangle52_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a neighbour 30 pixels to the left. Any colour from 1 to 4 on its d side is
            ' accepted, and its number is kept in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_1.Left - 30 = ctrl2.Left And triangle52_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Look for a neighbour 30 pixels to the right, which needs colour 3 or 4 on its g
            ' side; its number is kept in chiffre3g. Both side checks set the same flag, trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_1.Left + 30 = ctrl3.Left And triangle52_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle52_1.Top = triangle52_2.Top
                                            triangle52_1.Left = triangle52_2.Left
                                            triangle52_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap refusal runs once more before this window is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle52_1.Top = ctrl4.Top And triangle52_1.Left = ctrl4.Left And ctrl4.Name <> "triangle52_1" Then

                                    triangle52_1.Enabled = True
                                    triangle52_1.Top = triangle52_2.Top
                                    triangle52_1.Left = triangle52_2.Left
                                    triangle52_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third attempt. Row one pairs the anchor's chiffre2h with this piece's
            ' chiffre1b, and row two uses chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim zoom As New calculseul

                zoom.Show()
                If operation = 1 Then
                    zoom.chiffre1.Text = chiffre2h
                    zoom.chiffre2.Text = chiffre1b
                    zoom.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre2h > chiffre1b Then
                        zoom.chiffre1.Text = chiffre2h
                        zoom.chiffre2.Text = chiffre1b
                    Else
                        zoom.chiffre1.Text = chiffre1b
                        zoom.chiffre2.Text = chiffre2h
                    End If
                    zoom.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        zoom.chiffre1.Text = chiffre2h
                        zoom.chiffre2.Text = chiffre1b
                    Else
                        zoom.chiffre1.Text = chiffre1b
                        zoom.chiffre2.Text = chiffre2h
                    End If
                    zoom.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2h > chiffre1b Then
                        zoom.chiffre1.Text = chiffre2h
                        zoom.chiffre2.Text = chiffre1b
                    Else
                        zoom.chiffre1.Text = chiffre1b
                        zoom.chiffre2.Text = chiffre2h
                    End If
                    zoom.signe1.Text = ":"
                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        zoom.chiffre3.Text = chiffre3d
                        zoom.chiffre4.Text = chiffre1g
                        zoom.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre3d > chiffre1g Then
                            zoom.chiffre3.Text = chiffre3d
                            zoom.chiffre4.Text = chiffre1g
                        Else
                            zoom.chiffre3.Text = chiffre1g
                            zoom.chiffre4.Text = chiffre3d
                        End If
                        zoom.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            zoom.chiffre3.Text = chiffre3d
                            zoom.chiffre4.Text = chiffre1g
                        Else
                            zoom.chiffre3.Text = chiffre1g
                            zoom.chiffre4.Text = chiffre3d
                        End If
                        zoom.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre3d > chiffre1g Then
                            zoom.chiffre3.Text = chiffre3d
                            zoom.chiffre4.Text = chiffre1g
                        Else
                            zoom.chiffre3.Text = chiffre1g
                            zoom.chiffre4.Text = chiffre3d
                        End If
                        zoom.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        zoom.chiffre5.Text = chiffre4h
                        zoom.chiffre6.Text = chiffre1b
                        zoom.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre4h > chiffre1b Then
                            zoom.chiffre5.Text = chiffre4h
                            zoom.chiffre6.Text = chiffre1b
                        Else
                            zoom.chiffre5.Text = chiffre1b
                            zoom.chiffre6.Text = chiffre4h
                        End If
                        zoom.signe3.Text = "-"
                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            zoom.chiffre5.Text = chiffre4h
                            zoom.chiffre6.Text = chiffre1b
                        Else
                            zoom.chiffre5.Text = chiffre1b
                            zoom.chiffre6.Text = chiffre4h
                        End If
                        zoom.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre4h > chiffre1b Then
                            zoom.chiffre5.Text = chiffre4h
                            zoom.chiffre6.Text = chiffre1b
                        Else
                            zoom.chiffre5.Text = chiffre1b
                            zoom.chiffre6.Text = chiffre4h
                        End If
                        zoom.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    zoom.chiffre3.Text = "/"
                    zoom.chiffre4.Text = "/"
                    zoom.resultat2.Text = "/"
                    zoom.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    zoom.chiffre5.Text = "/"
                    zoom.chiffre6.Text = "/"
                    zoom.resultat3.Text = "/"
                    zoom.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    zoom.total.Text = "/"
                    zoom.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    zoom.m1.Text = nombrechiffre & " x"
                    zoom.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        zoom.m3.Text = nombrechiffre & " x"
                        zoom.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        zoom.m5.Text = nombrechiffre & " x"
                        zoom.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' At most one trg flag can be 1, since each later attempt runs only while the earlier ones
        ' are 0. Any of them means a piece was placed, so the counter goes up by one and is shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor found, the piece returns to triangle52_2's position. It stays enabled
        ' because nothing on this path disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_1.Top = triangle52_2.Top
            triangle52_1.Left = triangle52_2.Left
        End If
    End Sub

End Class
