' Handles the release of the draggable triangle piece triangle49_1 on Panel1. A right-button
' release swaps it for its twin triangle49_2; any other release tries to attach it to the
' triangles already fixed on the board. Up to three placement passes run in order: 30 pixels to
' the +x side of an anchor, then 30 pixels to the -x side, then 53 pixels above it, and each pass
' runs only if the earlier ones found no anchor. Every edge test sets a "coul…" name in couleur1,
' calls couleur_triangle and tests couleur; an accepted edge puts the same name in chiffre, calls
' chiffrage and copies chiffred, chiffreg or chiffreh into a shared operand. A successful drop
' opens a calculseul form with one to three operand rows and increments the placed-piece counter,
' while a rejection sends the piece back to triangle49_2's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Placement state lives in variables declared outside this handler rather than in locals, so
    ''' couleur_triangle, chiffrage and later drops all see what is written here. Only the three
    ''' form references are local.
    ''' </summary>
    Private Sub triangle49_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_1.MouseUpEvent
        ' At most one of these three forms is created per release, one per placement pass, because
        ' each later pass requires the earlier pass flags to still be 0.
        Dim calculypas As calculseul
        Dim calculypas2g As calculseul
        Dim calculypas3h As calculseul

        ' The placement scans below do not run after a right-button release.
        If e.button = 2 Then
            ' Hiding this piece and bringing triangle49_2 to the front puts the twin in its place.
            ' The twin's Top and Left are also the home position that every rejection below sends
            ' this piece back to.
            triangle49_1.Visible = False
            triangle49_2.Visible = True
            triangle49_2.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left-button release clears the drag flag. A release of any button other than
            ' 1 or 2 still runs the placement logic with _mouseDown unchanged.
            _mouseDown = False
        End If

        ' All nine flags are reset on every release because they are not locals. Stale values from
        ' an earlier drop would otherwise decide which pass runs and which calculseul rows get
        ' filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own fixed edge numbers. In the forms below, chiffre1g is paired
        ' with a neighbour's d value, chiffre1d with a neighbour's g value and chiffre1b with an h
        ' value.
        chiffre1g = 2
        chiffre1d = 1
        chiffre1b = 8

        ' First pass: each name triangle{a}_{b}, with a from 1 to 61 and b in 2, 4 and 6, is
        ' looked up by walking all of Panel1.Controls. That is 183 names per scan, each walking
        ' the whole control list.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled triangle counts as placed. Only a triangle whose Top is above
                        ' socle1.Top minus one triangle1_1 height can serve as an anchor; the
                        ' neighbour scans further down drop this height condition.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-character "triangle" prefix, so
                            ' triangle12_4 gives "coul12_4d". couleur1 must be set before
                            ' couleur_triangle is called, because couleur is tested right after it
                            ' returns.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()

                            ' The piece must lie within 10 pixels, on both axes, of the slot 30
                            ' pixels to the +x side of the anchor. Example: an anchor at Left 100,
                            ' Top 200 and a piece at Left 137, Top 195 give differences 7 and -5,
                            ' so the piece snaps to Left 130, Top 200.
                            If triangle49_1.Top - ctrl.Top <= 10 And triangle49_1.Top - ctrl.Top >= -10 And triangle49_1.Left - (ctrl.Left + 30) <= 10 And triangle49_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Any code from 1 to 4 on the anchor's d side accepts. Any other
                                ' value rejects at once, without trying the remaining candidates.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    chiffrage()
                                    ' chiffred is copied into chiffre2d straight away because
                                    ' every later chiffrage call in this handler goes through the
                                    ' same chiffre input.
                                    chiffre2d = chiffred


                                    ' Snapping to exact coordinates lets the neighbour scans test
                                    ' equality instead of a tolerance. Disabling marks the piece
                                    ' as placed, and the loop keeps comparing later candidates
                                    ' against this snapped position.
                                    triangle49_1.Top = ctrl.Top
                                    triangle49_1.Left = ctrl.Left + 30
                                    triangle49_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection returns the piece to triangle49_2's position and
                                    ' ends the handler, so no calculseul form opens and the
                                    ' counter is not changed.
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        If trg1 = 1 Then
            ' This scan runs only after a snap, since it depends on the piece's exact coordinates.
            ' The neighbour must sit exactly 30 pixels further on the +x side at the same Top, and
            ' its g code must be 3 or 4.
            For c = 1 To 61
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()


                                ' Example: a piece snapped at Left 130, Top 200 needs the
                                ' neighbour at exactly Left 160, Top 200; being off by one pixel
                                ' means no match.
                                If triangle49_1.Left + 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand candidate of the
                                        ' second calculseul row, paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong code undoes the whole
                                        ' placement. The piece goes home and is re-enabled,
                                        ' because the first scan disabled it when snapping.
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left


                                        triangle49_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'h en haut de b
        If trg1 = 1 Then
            ' Looks for a placed triangle exactly 53 pixels lower at the same Left, whose h code
            ' must be 1 or 4. chiffre4h then feeds the third row against chiffre1b.
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                couleur_triangle()
                                ' Example: a piece snapped at Top 200, Left 130 looks for a placed
                                ' triangle at Top 253, Left 130.
                                If triangle49_1.Top + 53 = ctrl3.Top And triangle49_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left


                                        triangle49_1.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'cas des substituables
        For h = 1 To 61
            ' Occupancy check over odd suffixes 1, 3 and 5: a placed odd-numbered triangle at
            ' exactly the piece's position means the slot is taken, so the piece goes home. The
            ' name test excludes triangle49_1 itself, which is in this list and, once snapped and
            ' disabled at that very spot, would otherwise always match.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            'substituables
                            If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                ' This check runs before any calculseul form is created, so a
                                ' taken slot never opens a form or changes the counter.
                                triangle49_1.Enabled = True
                                triangle49_1.Top = triangle49_2.Top
                                triangle49_1.Left = triangle49_2.Left
                                triangle49_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Show is non-modal, so the form appears first and the handler keeps filling its labels
        ' afterwards.
        If trg1 = 1 Then
            calculypas = New calculseul
            calculypas.Show()

            ' Operand order depends on operation. Value 1 keeps a fixed order, 2 and 4 put the
            ' larger value first so the difference is never negative and the larger number is the
            ' dividend, and 3 picks the order at random. Example: chiffre2d 7 and chiffre1g 2 with
            ' operation 2 show 7 - 2.
            If operation = 1 Then
                calculypas.chiffre1.Text = chiffre2d
                calculypas.chiffre2.Text = chiffre1g

                calculypas.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Ties take the Else branch. Example: chiffre2d 2 against chiffre1g 2 shows
                ' chiffre1g first, which gives the same numbers.
                If chiffre2d > chiffre1g Then
                    calculypas.chiffre1.Text = chiffre2d
                    calculypas.chiffre2.Text = chiffre1g
                Else
                    calculypas.chiffre1.Text = chiffre1g
                    calculypas.chiffre2.Text = chiffre2d
                End If
                calculypas.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, deciding which operand is shown first.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculypas.chiffre1.Text = chiffre2d
                    calculypas.chiffre2.Text = chiffre1g
                Else
                    calculypas.chiffre1.Text = chiffre1g
                    calculypas.chiffre2.Text = chiffre2d
                End If
                calculypas.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculypas.chiffre1.Text = chiffre2d
                    calculypas.chiffre2.Text = chiffre1g
                Else
                    calculypas.chiffre1.Text = chiffre1g
                    calculypas.chiffre2.Text = chiffre2d
                End If
                calculypas.signe1.Text = ":"
            End If


            ' The second row is filled only if a neighbour was found on the +30 side. It follows
            ' the same ordering rules, with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculypas.chiffre3.Text = chiffre3g
                    calculypas.chiffre4.Text = chiffre1d

                    calculypas.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculypas.chiffre3.Text = chiffre3g
                        calculypas.chiffre4.Text = chiffre1d
                    Else
                        calculypas.chiffre3.Text = chiffre1d
                        calculypas.chiffre4.Text = chiffre3g
                    End If
                    calculypas.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own random order, so different rows can come out flipped
                    ' independently.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculypas.chiffre3.Text = chiffre3g
                        calculypas.chiffre4.Text = chiffre1d
                    Else
                        calculypas.chiffre3.Text = chiffre1d
                        calculypas.chiffre4.Text = chiffre3g
                    End If
                    calculypas.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculypas.chiffre3.Text = chiffre3g
                        calculypas.chiffre4.Text = chiffre1d
                    Else
                        calculypas.chiffre3.Text = chiffre1d
                        calculypas.chiffre4.Text = chiffre3g
                    End If
                    calculypas.signe2.Text = ":"
                End If
            End If

            ' The third row uses the triangle below, chiffre4h against chiffre1b, with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculypas.chiffre5.Text = chiffre4h
                    calculypas.chiffre6.Text = chiffre1b

                    calculypas.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculypas.chiffre5.Text = chiffre4h
                        calculypas.chiffre6.Text = chiffre1b
                    Else
                        calculypas.chiffre5.Text = chiffre1b
                        calculypas.chiffre6.Text = chiffre4h
                    End If
                    calculypas.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculypas.chiffre5.Text = chiffre4h
                        calculypas.chiffre6.Text = chiffre1b
                    Else
                        calculypas.chiffre5.Text = chiffre1b
                        calculypas.chiffre6.Text = chiffre4h
                    End If
                    calculypas.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculypas.chiffre5.Text = chiffre4h
                        calculypas.chiffre6.Text = chiffre1b
                    Else
                        calculypas.chiffre5.Text = chiffre1b
                        calculypas.chiffre6.Text = chiffre4h
                    End If
                    calculypas.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour shows "/" in both operands and in its result, and its result
            ' box is disabled.
            If trd1 = 0 Then
                calculypas.chiffre3.Text = "/"
                calculypas.chiffre4.Text = "/"
                calculypas.resultat2.Text = "/"
                calculypas.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculypas.chiffre5.Text = "/"
                calculypas.chiffre6.Text = "/"
                calculypas.resultat3.Text = "/"
                calculypas.resultat3.Enabled = False
            End If

            ' The total box stays enabled whenever at least one of rows two and three was filled.
            If trd1 = 0 And trh1 = 0 Then
                calculypas.total.Text = "/"
                calculypas.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its m labels. Rows left as "/" keep their m labels as they are.
            If chiffremultiple = 1 Then

                calculypas.m1.Text = nombrechiffre & " x"
                calculypas.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculypas.m3.Text = nombrechiffre & " x"
                    calculypas.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculypas.m5.Text = nombrechiffre & " x"
                    calculypas.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If

        ' Second pass, tried only if no anchor accepted the piece on its +30 side. The piece now
        ' snaps 30 pixels to the -x side of an anchor whose g code is 3 or 4.
        If trg1 = 0 Then

            'droite de la case
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 100, Top 200 and a piece at Left 64,
                                ' Top 206 give 64 - 70 = -6 and 6, both within 10, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle49_1.Top - ctrl.Top <= 10 And triangle49_1.Top - ctrl.Top >= -10 And triangle49_1.Left - (ctrl.Left - 30) <= 10 And triangle49_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg


                                        triangle49_1.Top = ctrl.Top
                                        triangle49_1.Left = ctrl.Left - 30
                                        triangle49_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is only ever set, never cleared, in this handler.
                                        gauche = 1
                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' droite de la case 2eme chiffre

            If trg2 = 1 Then
                ' Exact neighbour 30 pixels on the -x side at the same Top; any d code from 1 to 4
                ' accepts, and chiffre3d pairs with chiffre1g in row two.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()


                                    If triangle49_1.Left - 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left

                                            triangle49_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'h en haut de b
            If trg2 = 1 Then
                ' This repeats the below-neighbour test of the first pass and shares chiffre4h
                ' with it. At most one pass sets its flag per release, since each later pass
                ' requires the earlier flags to be 0.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    couleur_triangle()

                                    If triangle49_1.Top + 53 = ctrl3.Top And triangle49_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left

                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'cas des substituables
            For h = 1 To 61
                ' The occupancy check is repeated because this pass may have moved the piece to a
                ' different spot.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'substituables
                                If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                    triangle49_1.Enabled = True
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    triangle49_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This form pairs chiffre2g with chiffre1d in row one, chiffre3d with chiffre1g in row
            ' two and chiffre4h with chiffre1b in row three.
            If trg2 = 1 Then

                calculypas2g = New calculseul
                calculypas2g.Show()

                If operation = 1 Then
                    calculypas2g.chiffre1.Text = chiffre2g
                    calculypas2g.chiffre2.Text = chiffre1d

                    calculypas2g.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calculypas2g.chiffre1.Text = chiffre2g
                        calculypas2g.chiffre2.Text = chiffre1d
                    Else
                        calculypas2g.chiffre1.Text = chiffre1d
                        calculypas2g.chiffre2.Text = chiffre2g
                    End If
                    calculypas2g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculypas2g.chiffre1.Text = chiffre2g
                        calculypas2g.chiffre2.Text = chiffre1d
                    Else
                        calculypas2g.chiffre1.Text = chiffre1d
                        calculypas2g.chiffre2.Text = chiffre2g
                    End If
                    calculypas2g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculypas2g.chiffre1.Text = chiffre2g
                        calculypas2g.chiffre2.Text = chiffre1d
                    Else
                        calculypas2g.chiffre1.Text = chiffre1d
                        calculypas2g.chiffre2.Text = chiffre2g
                    End If
                    calculypas2g.signe1.Text = ":"
                End If


                ' Row two follows the same larger-first and random-order rules as the first form.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculypas2g.chiffre3.Text = chiffre3d
                        calculypas2g.chiffre4.Text = chiffre1g

                        calculypas2g.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculypas2g.chiffre3.Text = chiffre3d
                            calculypas2g.chiffre4.Text = chiffre1g
                        Else
                            calculypas2g.chiffre3.Text = chiffre1g
                            calculypas2g.chiffre4.Text = chiffre3d
                        End If
                        calculypas2g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculypas2g.chiffre3.Text = chiffre3d
                            calculypas2g.chiffre4.Text = chiffre1g
                        Else
                            calculypas2g.chiffre3.Text = chiffre1g
                            calculypas2g.chiffre4.Text = chiffre3d
                        End If
                        calculypas2g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculypas2g.chiffre3.Text = chiffre3d
                            calculypas2g.chiffre4.Text = chiffre1g
                        Else
                            calculypas2g.chiffre3.Text = chiffre1g
                            calculypas2g.chiffre4.Text = chiffre3d
                        End If
                        calculypas2g.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculypas2g.chiffre5.Text = chiffre4h
                        calculypas2g.chiffre6.Text = chiffre1b

                        calculypas2g.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculypas2g.chiffre5.Text = chiffre4h
                            calculypas2g.chiffre6.Text = chiffre1b
                        Else
                            calculypas2g.chiffre5.Text = chiffre1b
                            calculypas2g.chiffre6.Text = chiffre4h
                        End If
                        calculypas2g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculypas2g.chiffre5.Text = chiffre4h
                            calculypas2g.chiffre6.Text = chiffre1b
                        Else
                            calculypas2g.chiffre5.Text = chiffre1b
                            calculypas2g.chiffre6.Text = chiffre4h
                        End If
                        calculypas2g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculypas2g.chiffre5.Text = chiffre4h
                            calculypas2g.chiffre6.Text = chiffre1b
                        Else
                            calculypas2g.chiffre5.Text = chiffre1b
                            calculypas2g.chiffre6.Text = chiffre4h
                        End If
                        calculypas2g.signe3.Text = ":"
                    End If
                End If


                ' Placeholder and disabling rules match the first form, driven here by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calculypas2g.chiffre3.Text = "/"
                    calculypas2g.chiffre4.Text = "/"
                    calculypas2g.resultat2.Text = "/"
                    calculypas2g.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculypas2g.chiffre5.Text = "/"
                    calculypas2g.chiffre6.Text = "/"
                    calculypas2g.resultat3.Text = "/"
                    calculypas2g.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculypas2g.total.Text = "/"
                    calculypas2g.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculypas2g.m1.Text = nombrechiffre & " x"
                    calculypas2g.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculypas2g.m3.Text = nombrechiffre & " x"
                        calculypas2g.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculypas2g.m5.Text = nombrechiffre & " x"
                        calculypas2g.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Third pass, tried only when neither side placement found an anchor. The piece snaps 53
        ' pixels above an anchor whose h code is 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            'cas mixte

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                couleur_triangle()

                                ' The test measures piece.Top against ctrl.Top - 53. Example: an
                                ' anchor at Top 300, Left 120 and a piece at Top 250, Left 125
                                ' give 250 - 300 + 53 = 3 and 5, so the piece snaps to Top 247,
                                ' Left 120.
                                If triangle49_1.Top - ctrl.Top + 53 <= 10 And triangle49_1.Top - ctrl.Top + 53 >= -10 And triangle49_1.Left - ctrl.Left <= 10 And triangle49_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh


                                        ' As in the other passes, the exact snap and the disabled
                                        ' state are what the following neighbour and occupancy
                                        ' scans rely on.
                                        triangle49_1.Top = ctrl.Top - 53
                                        triangle49_1.Left = ctrl.Left
                                        triangle49_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '2e chiffre droite
            If trg3 = 1 Then
                ' A placed triangle exactly 30 pixels on the -x side with any d code from 1 to 4
                ' sets chiffre3d and trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()


                                    If triangle49_1.Left - 30 = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left

                                            triangle49_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '2e chiffre gauche
            If trg3 = 1 Then
                ' A placed triangle exactly 30 pixels on the +x side with g code 3 or 4 sets
                ' chiffre3g and the same trd3 flag as the -x neighbour.
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()


                                    If triangle49_1.Left + 30 = ctrl3.Left And triangle49_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left

                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated for the position this pass snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'substituables
                                If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                    triangle49_1.Enabled = True
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    triangle49_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This form's first row pairs the anchor's chiffre2h with the piece's chiffre1b, using
            ' the same ordering rules as the other forms.
            If trg3 = 1 Then

                calculypas3h = New calculseul
                calculypas3h.Show()

                If operation = 1 Then
                    calculypas3h.chiffre1.Text = chiffre2h
                    calculypas3h.chiffre2.Text = chiffre1b

                    calculypas3h.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculypas3h.chiffre1.Text = chiffre2h
                        calculypas3h.chiffre2.Text = chiffre1b
                    Else
                        calculypas3h.chiffre1.Text = chiffre1b
                        calculypas3h.chiffre2.Text = chiffre2h
                    End If
                    calculypas3h.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculypas3h.chiffre1.Text = chiffre2h
                        calculypas3h.chiffre2.Text = chiffre1b
                    Else
                        calculypas3h.chiffre1.Text = chiffre1b
                        calculypas3h.chiffre2.Text = chiffre2h
                    End If
                    calculypas3h.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculypas3h.chiffre1.Text = chiffre2h
                        calculypas3h.chiffre2.Text = chiffre1b
                    Else
                        calculypas3h.chiffre1.Text = chiffre1b
                        calculypas3h.chiffre2.Text = chiffre2h
                    End If
                    calculypas3h.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calculypas3h.chiffre3.Text = chiffre3d
                        calculypas3h.chiffre4.Text = chiffre1g

                        calculypas3h.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculypas3h.chiffre3.Text = chiffre3d
                            calculypas3h.chiffre4.Text = chiffre1g
                        Else
                            calculypas3h.chiffre3.Text = chiffre1g
                            calculypas3h.chiffre4.Text = chiffre3d
                        End If
                        calculypas3h.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculypas3h.chiffre3.Text = chiffre3d
                            calculypas3h.chiffre4.Text = chiffre1g
                        Else
                            calculypas3h.chiffre3.Text = chiffre1g
                            calculypas3h.chiffre4.Text = chiffre3d
                        End If
                        calculypas3h.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculypas3h.chiffre3.Text = chiffre3d
                            calculypas3h.chiffre4.Text = chiffre1g
                        Else
                            calculypas3h.chiffre3.Text = chiffre1g
                            calculypas3h.chiffre4.Text = chiffre3d
                        End If
                        calculypas3h.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculypas3h.chiffre5.Text = chiffre4h
                        calculypas3h.chiffre6.Text = chiffre1b

                        calculypas3h.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculypas3h.chiffre5.Text = chiffre4h
                            calculypas3h.chiffre6.Text = chiffre1b
                        Else
                            calculypas3h.chiffre5.Text = chiffre1b
                            calculypas3h.chiffre6.Text = chiffre4h
                        End If
                        calculypas3h.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculypas3h.chiffre5.Text = chiffre4h
                            calculypas3h.chiffre6.Text = chiffre1b
                        Else
                            calculypas3h.chiffre5.Text = chiffre1b
                            calculypas3h.chiffre6.Text = chiffre4h
                        End If
                        calculypas3h.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculypas3h.chiffre5.Text = chiffre4h
                            calculypas3h.chiffre6.Text = chiffre1b
                        Else
                            calculypas3h.chiffre5.Text = chiffre1b
                            calculypas3h.chiffre6.Text = chiffre4h
                        End If
                        calculypas3h.signe3.Text = ":"
                    End If
                End If


                If trd3 = 0 Then
                    calculypas3h.chiffre3.Text = "/"
                    calculypas3h.chiffre4.Text = "/"
                    calculypas3h.resultat2.Text = "/"
                    calculypas3h.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculypas3h.chiffre5.Text = "/"
                    calculypas3h.chiffre6.Text = "/"
                    calculypas3h.resultat3.Text = "/"
                    calculypas3h.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculypas3h.total.Text = "/"
                    calculypas3h.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculypas3h.m1.Text = nombrechiffre & " x"
                    calculypas3h.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculypas3h.m3.Text = nombrechiffre & " x"
                        calculypas3h.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculypas3h.m5.Text = nombrechiffre & " x"
                        calculypas3h.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If

        ' Any of the three pass flags means the piece stayed on the board, since every rejection
        ' exits earlier. The placed-piece count rises by one and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor in any pass, so the piece returns to triangle49_2's position. This handler did
        ' not disable it in that case.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_1.Top = triangle49_2.Top
            triangle49_1.Left = triangle49_2.Left

        End If

    End Sub

End Class
