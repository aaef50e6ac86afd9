' Handles the release of the draggable triangle43_1 piece on Panel1. It tries to snap the piece
' next to a triangle already placed there and checks the colour of each edge that touches. It then
' opens a calculseul window with one arithmetic exercise per matching edge. Three placement
' attempts run in order: with the anchor to the piece's left, then to its right, then below it.
' Each later attempt runs only when the earlier ones set no flag. Every lookup builds a control
' name such as "triangle12_4" and scans Panel1.Controls for it. It stores a derived "coul…" key in
' couleur1 or chiffre, calls couleur_triangle or chiffrage, and reads couleur, chiffreg, chiffred
' or chiffreh afterwards. A rejected edge or an overlap sends the piece back to triangle43_2's
' position and leaves at once, so no window opens and the counter is not incremented.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle43_1. The loop counters, flags and operands it uses
    ''' (a, b, ctrl, trg1, chiffre2d and the rest) are declared outside this handler. They are
    ''' shared state that this handler overwrites on each drop, and values from one drop can only
    ''' reach the next one where the reset below does not cover them.
    ''' </summary>
    Private Sub triangle43_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_1.MouseUpEvent

        ' The right button swaps the visible image to triangle43_2. The placement logic below does
        ' not run after a right click, because the handler leaves here.
        If e.button = 2 Then
            triangle43_1.Visible = False
            triangle43_2.Visible = True
            triangle43_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release whose button value is neither 1 nor 2
        ' still runs the whole placement below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags restart at 0 on each release because the later branches test them. They
        ' decide which placement attempt runs and which exercise rows are filled, and values left
        ' from an earlier drop would skip attempts or fill rows with old operands.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own edge values. chiffre1g pairs with a neighbour's right-side
        ' ("d") value and chiffre1d with a neighbour's left-side ("g") value. chiffre1b pairs with
        ' the "h" value of the triangle 53 pixels lower in the same column.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1b = 3
        ' First attempt: find a placed triangle that the piece sits just to the right of. a runs
        ' from 1 to 61 and b takes 2, 4 and 6, so only names ending in _2, _4 or _6 are tried.
        ' That is 183 names, and each one costs a full scan of Panel1.Controls.
        a = 1
        Do
            b = 2
            Do
                ' The name comes from the two counters, so a = 12 and b = 4 give "triangle12_4". A
                ' name with no matching control simply produces no match in the scan.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, and this handler disables
                        ' triangle43_1 whenever it snaps. The Top test keeps only triangles whose
                        ' top lies above socle1.Top minus one triangle height. With socle1.Top at
                        ' 500 and triangle1_1.Height at 50, anchors need a Top below 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" yields the key "coul12_4d". The length 12 only caps
                            ' how much is copied and exceeds what remains.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur1 is assigned right before this call and couleur is tested
                            ' right after it. The same pairing repeats at every edge check below,
                            ' so the assignment must stay ahead of the call.
                            couleur_triangle()
                            ' This is a snap window of ±10 pixels on each axis around the anchor's
                            ' right-hand slot (same Top, Left + 30). Example: an anchor at Top
                            ' 205, Left 120 and a drop at Top 212, Left 148 give 212 − 205 = 7 and
                            ' 148 − 150 = −2. Both are in range, so the piece snaps.
                            If triangle43_1.Top - ctrl.Top <= 10 And triangle43_1.Top - ctrl.Top >= -10 And triangle43_1.Left - (ctrl.Left + 30) <= 10 And triangle43_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The colour is judged only when the piece lies inside the window.
                                ' A couleur outside 1 to 4 rejects the drop at once, before any
                                ' neighbour or overlap check.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage gets the same key as couleur_triangle. Its
                                    ' chiffred result becomes chiffre2d, the anchor's operand in
                                    ' the first exercise row.
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies exact coordinates. The neighbour and overlap
                                    ' checks that follow rely on this because they compare with =
                                    ' rather than a tolerance.
                                    triangle43_1.Top = ctrl.Top
                                    triangle43_1.Left = ctrl.Left + 30
                                    ' The scan does not stop after a snap. A later anchor that
                                    ' still lies within 10 pixels of the snapped position snaps
                                    ' the piece again and overwrites chiffre2d.
                                    triangle43_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection moves the piece to wherever triangle43_2 currently
                                    ' is, the image that the right-click branch shows in its
                                    ' place.
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next ctrl
                b = b + 2
            Loop Until b > 6
            a = a + 1

        Loop Until a > 61

        'mesure triangle gauche
        If trg1 = 1 Then
            ' With the anchor on the left, look for a placed triangle exactly 30 pixels to the
            ' right on the same row. Its left-side ("g") value feeds the second exercise row. On
            ' this edge only colours 2 and 4 are accepted, fewer than the 1 to 4 allowed for the
            ' anchor.
            c = 1
            Do
                d = 2
                Do
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality works only because the piece now holds the anchor's
                                ' whole-pixel coordinates. A neighbour offset by a single pixel is
                                ' not found, and trd1 stays 0.
                                If triangle43_1.Left + 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A touching neighbour with the wrong colour undoes the
                                        ' snap. The piece goes back, is enabled again so it can be
                                        ' dragged, and no exercise window opens.
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                    d = d + 2
                Loop Until d > 6
                c = c + 1
            Loop Until c > 61
        End If
        'mesure triangle haut
        If trg1 = 1 Then
            ' Same kind of scan for a placed triangle 53 pixels lower in the same column. Its "h"
            ' value feeds the third row, and only colours 1 and 4 are accepted.
            f = 1
            Do
                g = 2
                Do
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle43_1.Top + 53 = ctrl3.Top And triangle43_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        triangle43_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                    g = g + 2
                Loop Until g > 6
                f = f + 1
            Loop Until f > 61
        End If

        ' Overlap check over names ending in _1, _3 or _5: i takes 1, 3 and 5, and the loop ends
        ' once i passes 5. It runs even when nothing snapped, so a drop landing exactly on such a
        ' placed triangle is also sent back.
        h = 1
        Do
            i = 1
            Do
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle43_1 has an odd suffix and is itself disabled after
                            ' snapping. Without the name test it would match its own position, and
                            ' every successful snap would be undone here.
                            If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then
                                triangle43_1.Enabled = True
                                triangle43_1.Top = triangle43_2.Top
                                triangle43_1.Left = triangle43_2.Left
                                triangle43_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
                i = i + 2
            Loop Until i > 5
            h = h + 1
        Loop Until h > 61

        ' The exercise window is built only after every check has passed. Each accepted drop opens
        ' a fresh calculseul instance, held in a local variable that shares the form's type name.
        ' Row 1 pairs the anchor's chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation picks the exercise, shown through the sign label: 1 addition, 2
            ' subtraction, 3 multiplication, 4 division. Any other value leaves row 1's operands
            ' and sign as the new form has them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value by the > comparison goes first. With chiffre2d
                ' = 2 and chiffre1g = 3 the row reads 3 - 2, not 2 - 3. On a tie chiffre1g goes
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1). So 2
                ' * Rnd() + 1 lies in [1, 3), and Int yields 1 or 2: Rnd 0.3 gives 1.6, hence 1,
                ' while Rnd 0.7 gives 2.4, hence 2. This only randomises which factor is shown
                ' first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands like subtraction, so 3 and 4 appear as 4 : 3.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If


            ' Row 2 pairs the right-hand neighbour's chiffre3g with chiffre1d, using the same
            ' operation rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g

                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower triangle's chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If

                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour gets "/" in its operands and result, and its result box is
            ' disabled. Only rows that have a neighbour stay open for input.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With only row 1 present, the total box is blanked and disabled as well. A single
            ' neighbour on either edge keeps it active.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of every filled row read nombrechiffre
            ' followed by " x", for example "10 x" when nombrechiffre is 10. m1 and m2 always do
            ' so here, and blanked rows keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        'mesure triangle  à gauche
        If trg1 = 0 Then

            ' Second attempt, run only when the first found no anchor. The piece should sit 30
            ' pixels to the left of a placed triangle, so the anchor's left-side ("g") value is
            ' read and only colours 2 and 4 are accepted.
            a = 1
            Do
                b = 2
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' The window is centred on (ctrl.Left − 30, ctrl.Top). An anchor
                                ' at Left 120, Top 205 accepts drops with Left 80 to 100 and Top
                                ' 195 to 215, then snaps the piece to Left 90.
                                If triangle43_1.Top - ctrl.Top <= 10 And triangle43_1.Top - ctrl.Top >= -10 And triangle43_1.Left - (ctrl.Left - 30) <= 10 And triangle43_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_1.Top = ctrl.Top
                                        triangle43_1.Left = ctrl.Left - 30
                                        triangle43_1.Enabled = False
                                        trg2 = 1
                                        ' Only this attempt sets gauche, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                    b = b + 2
                Loop Until b > 6
                a = a + 1

            Loop Until a > 61
            'mesure triangle droit
            If trg2 = 1 Then
                ' Mirror of the first attempt's neighbour scan. The other neighbour now sits 30
                ' pixels further left, and its right-side ("d") value, with any colour from 1 to
                ' 4, fills chiffre3d for row 2.
                c = 1
                Do
                    d = 2
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The exact offset works here for the same reason as before:
                                    ' the snap just copied the anchor's coordinates minus 30.
                                    If triangle43_1.Left - 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                        d = d + 2
                    Loop Until d > 6
                    c = c + 1
                Loop Until c > 61
            End If

            'mesure triangle haut
            If trg2 = 1 Then
                ' The below-neighbour scan matches the first attempt's. It writes the same
                ' chiffre4h and accepts colours 1 and 4 only.
                f = 1
                Do
                    g = 2
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_1.Top + 53 = ctrl3.Top And triangle43_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                        g = g + 2
                    Loop Until g > 6
                    f = f + 1
                Loop Until f > 61
            End If

            ' The overlap check is repeated because this attempt may have moved the piece onto an
            ' odd-suffixed triangle's exact spot.
            h = 1
            Do
                i = 1
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then
                                    triangle43_1.Enabled = True
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    triangle43_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                    i = i + 2
                Loop Until i > 5
                h = h + 1
            Loop Until h > 61

            ' Rows are filled as in the first attempt but with the sides swapped. Row 1 pairs the
            ' anchor's chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3
            ' again uses chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    ' The operation rules are the same as in the first attempt: subtraction and
                    ' division put the greater value first, and multiplication draws a random
                    ' order.
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Row 2 is filled only if the left-hand neighbour scan set trd2.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g

                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = ":"
                    End If

                End If
                ' Row 3 is filled only if the lower neighbour scan set trh2.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If

                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If

                ' Missing rows and the total are blanked and disabled exactly as in the first
                ' attempt.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Same nombrechiffre labelling as the first attempt, limited to the rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, run only if neither side produced an anchor. The piece should rest 53
        ' pixels above a placed triangle in the same column, so that triangle's "h" value is read
        ' and only colours 1 and 4 are accepted.
        If trg1 = 0 And trg2 = 0 Then

            a = 1
            Do
                b = 2
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Adding 53 compares the piece with the slot above the anchor. An
                                ' anchor at Top 300 gives a target Top of 247, so drops with Top
                                ' 237 to 257 and Left within 10 of the anchor's qualify.
                                If triangle43_1.Top - ctrl.Top + 53 <= 10 And triangle43_1.Top - ctrl.Top + 53 >= -10 And triangle43_1.Left - ctrl.Left <= 10 And triangle43_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap places the piece exactly 53 pixels above the
                                        ' anchor. The neighbour scans that follow compare against
                                        ' these coordinates with =.
                                        triangle43_1.Top = ctrl.Top - 53
                                        triangle43_1.Left = ctrl.Left
                                        triangle43_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_1.Top = triangle43_2.Top
                                        triangle43_1.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                    b = b + 2
                Loop Until b > 6
                a = a + 1

            Loop Until a > 61
            If trg3 = 1 Then
                ' Looks for a neighbour 30 pixels to the left. Its "d" value, with any colour from
                ' 1 to 4, goes to chiffre3d and sets trd3 for row 2.
                c = 1
                Do
                    d = 2
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_1.Left - 30 = ctrl2.Left And triangle43_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                        d = d + 2
                    Loop Until d > 6
                    c = c + 1
                Loop Until c > 61
            End If
            If trg3 = 1 Then
                ' Looks for a neighbour 30 pixels to the right on the same row. Only colours 2 and
                ' 4 are accepted, and success writes chiffre3g and also sets trd3.
                f = 1
                Do
                    g = 2
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_1.Left + 30 = ctrl3.Left And triangle43_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_1.Top = triangle43_2.Top
                                            triangle43_1.Left = triangle43_2.Left
                                            triangle43_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                        g = g + 2
                    Loop Until g > 6
                    f = f + 1
                Loop Until f > 61
            End If
            ' Overlap check once more, against the position this attempt may have snapped to.
            h = 1
            Do
                i = 1
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_1.Top = ctrl4.Top And triangle43_1.Left = ctrl4.Left And ctrl4.Name <> "triangle43_1" Then
                                    triangle43_1.Enabled = True
                                    triangle43_1.Top = triangle43_2.Top
                                    triangle43_1.Left = triangle43_2.Left
                                    triangle43_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                    i = i + 2
                Loop Until i > 5
                h = h + 1
            Loop Until h > 61


            ' Row 1 pairs the anchor's chiffre2h with chiffre1b. Row 2, when trd3 is 1, pairs
            ' chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' Row 2 follows the same operation rules as the other rows, with chiffre3d as the
                ' neighbour's operand.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1. None of this attempt's scans assigns trh3,
                ' so after the reset at the top this row is blanked by the block that follows.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Blanking of missing rows and of the total follows the same rules as in the other
                ' two attempts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Same nombrechiffre labelling, applied to the rows this attempt filled.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Only drops that snapped and passed every check reach this point, because each rejection
        ' leaves the handler earlier. compteur displays the running total kept in
        ' compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that found no anchor in any attempt returns the piece to triangle43_2's current
        ' position. No window opens and the counter stays unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_1.Top = triangle43_2.Top
            triangle43_1.Left = triangle43_2.Left

        End If

    End Sub

End Class
