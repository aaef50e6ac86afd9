' Handles the release of a dragged tile on Panel1, snapping it beside an already placed (disabled)
' tile or moving it back onto triangle48_2's spot. Placements are tried in turn: right of a placed
' tile, left of one, then above one, each only when earlier tries found no anchor. For the anchor
' and for exactly adjacent placed tiles, couleur_triangle yields a colour code and chiffrage a
' number, each driven by a class field set just before the call, and a wrong colour rejects the
' drop. An accepted drop opens a calculseul window pairing the tile's own numbers with its
' neighbours' numbers and raises the counter.
Partial Public Class jeua2 : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection moves the tile to triangle48_2's position and leaves through Exit Sub, so
    ''' the counter update at the end runs only when no rejection happened.
    ''' </summary>
    Private Sub triangle48_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_3.MouseUpEvent
        ' Button 2 hides this tile and shows triangle48_4 on top, and button 1 ends dragging. The
        ' matching below does not run after a right release.
        If e.button = 2 Then
            triangle48_3.Visible = False
            triangle48_4.Visible = True
            triangle48_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are class fields that keep their values between releases, so they are
        ' cleared before every check. trg1 to trg3 mark which of the three placements snapped, and
        ' the trd and trh flags mark a side or lower neighbour found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this tile's own three sides; the result windows pair chiffre1g,
        ' chiffre1d and chiffre1b with the numbers read from the neighbours that meet them.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1b = 7

        ' First try: look for a disabled even-numbered tile (suffix _2, _4 or _6, from triangle1_2
        ' up to triangle61_6) to act as anchor, with the dropped tile placed 30 pixels to its
        ' right.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every control in Panel1 is compared with each built name, and scanning goes on
                ' after a hit while later checks use the snapped position, so another placed tile
                ' within 10 pixels of it can still move the tile again or reject the drop.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed, and a tile whose Top is not above
                        ' socle1.Top minus the height of triangle1_1 is never used as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_4 gives coul12_4d; the length 12 only caps how much is
                            ' taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be
                            ' assigned first; every colour lookup below keeps that same order.
                            couleur_triangle()
                            ' Snap window of plus or minus 10 pixels on both axes. Example: anchor
                            ' at Left 200, Top 100 and tile dropped at Left 235, Top 95 give
                            ' differences 5 and 5, so the tile snaps to Left 230, Top 100.
                            If triangle48_3.Top - ctrl.Top <= 10 And triangle48_3.Top - ctrl.Top >= -10 And triangle48_3.Left - (ctrl.Left + 30) <= 10 And triangle48_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d code must be 1 or 4; any other code sends the
                                ' tile home and ends the handler without touching the counter.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is the input of chiffrage and chiffred is read as
                                    ' its result, so chiffre must be set first; chiffreg and
                                    ' chiffreh are read the same way below.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle48_3.Top = ctrl.Top
                                    triangle48_3.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is also why the
                                    ' overlap guard further down has to skip triangle48_3 by name.
                                    triangle48_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second step of the first try: a disabled even tile at exactly the same Top and exactly
        ' 30 pixels further right counts as a side neighbour; no tolerance window is used here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_3.Left + 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                    ' Its g code accepts 1 to 4 and its number is later paired
                                    ' with chiffre1d; any other code undoes the drop, including
                                    ' clearing the Enabled lock set at the snap, and ends the
                                    ' handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        triangle48_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third step: a disabled even tile exactly 53 pixels lower at the same Left is the
        ' neighbour below. Example: a tile at Top 100 looks for one at Top 153, whose h code must
        ' be 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle48_3.Top + 53 = ctrl3.Top And triangle48_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        triangle48_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, run whether or not a snap happened: if a disabled odd-numbered tile
        ' (suffix _1, _3 or _5) other than this one sits at exactly this Top and Left, the drop is
        ' undone and the handler ends before any window opens or the counter moves.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                triangle48_3.Enabled = True
                                triangle48_3.Top = triangle48_2.Top
                                triangle48_3.Left = triangle48_2.Left
                                triangle48_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each successful first-try drop creates its own calculseul window; Show runs before the
        ' fields are filled, so the window appears and is then populated.
        If trg1 = 1 Then
            Dim resultat4 As New calculseul
            resultat4.Show()
            ' Row 1 pairs the anchor's d number with this tile's g number, 4. operation picks the
            ' sign; a value outside 1 to 4 leaves the row's labels as the window already has them.
            If operation = 1 Then
                resultat4.chiffre1.Text = chiffre2d
                resultat4.chiffre2.Text = chiffre1g
                resultat4.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so chiffre2d = 9 shows 9 - 4 and
                ' chiffre2d = 3 shows 4 - 3; equal values take the Else branch.
                If chiffre2d > chiffre1g Then
                    resultat4.chiffre1.Text = chiffre2d
                    resultat4.chiffre2.Text = chiffre1g
                Else
                    resultat4.chiffre1.Text = chiffre1g
                    resultat4.chiffre2.Text = chiffre2d
                End If
                resultat4.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 and the operand order of the product is picked at random; Randomize reseeds
                ' from the system timer first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat4.chiffre1.Text = chiffre2d
                    resultat4.chiffre2.Text = chiffre1g
                Else
                    resultat4.chiffre1.Text = chiffre1g
                    resultat4.chiffre2.Text = chiffre2d
                End If
                resultat4.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, using the same test as subtraction.
                If chiffre2d > chiffre1g Then
                    resultat4.chiffre1.Text = chiffre2d
                    resultat4.chiffre2.Text = chiffre1g
                Else
                    resultat4.chiffre1.Text = chiffre1g
                    resultat4.chiffre2.Text = chiffre2d
                End If
                resultat4.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-hand neighbour was found: its g number chiffre3g
            ' is paired with this tile's d number, 2, under the same four sign rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat4.chiffre3.Text = chiffre3g
                    resultat4.chiffre4.Text = chiffre1d
                    resultat4.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat4.chiffre3.Text = chiffre3g
                        resultat4.chiffre4.Text = chiffre1d
                    Else
                        resultat4.chiffre3.Text = chiffre1d
                        resultat4.chiffre4.Text = chiffre3g
                    End If
                    resultat4.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat4.chiffre3.Text = chiffre3g
                        resultat4.chiffre4.Text = chiffre1d
                    Else
                        resultat4.chiffre3.Text = chiffre1d
                        resultat4.chiffre4.Text = chiffre3g
                    End If
                    resultat4.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat4.chiffre3.Text = chiffre3g
                        resultat4.chiffre4.Text = chiffre1d
                    Else
                        resultat4.chiffre3.Text = chiffre1d
                        resultat4.chiffre4.Text = chiffre3g
                    End If
                    resultat4.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h number chiffre4h with this tile's chiffre1b, 7.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat4.chiffre5.Text = chiffre4h
                    resultat4.chiffre6.Text = chiffre1b
                    resultat4.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        resultat4.chiffre5.Text = chiffre4h
                        resultat4.chiffre6.Text = chiffre1b
                    Else
                        resultat4.chiffre5.Text = chiffre1b
                        resultat4.chiffre6.Text = chiffre4h
                    End If
                    resultat4.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat4.chiffre5.Text = chiffre4h
                        resultat4.chiffre6.Text = chiffre1b
                    Else
                        resultat4.chiffre5.Text = chiffre1b
                        resultat4.chiffre6.Text = chiffre4h
                    End If
                    resultat4.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat4.chiffre5.Text = chiffre4h
                        resultat4.chiffre6.Text = chiffre1b
                    Else
                        resultat4.chiffre5.Text = chiffre1b
                        resultat4.chiffre6.Text = chiffre4h
                    End If
                    resultat4.signe3.Text = ":"
                End If
            End If
            ' A missing row is shown as "/" and its answer box disabled, so only rows with a real
            ' neighbour can be answered.
            If trd1 = 0 Then
                resultat4.chiffre3.Text = "/"
                resultat4.chiffre4.Text = "/"
                resultat4.resultat2.Text = "/"
                resultat4.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat4.chiffre5.Text = "/"
                resultat4.chiffre6.Text = "/"
                resultat4.resultat3.Text = "/"
                resultat4.resultat3.Enabled = False
            End If
            ' With neither neighbour row there is nothing to add up, so the total box is disabled
            ' as well.
            If trd1 = 0 And trh1 = 0 Then
                resultat4.total.Text = "/"
                resultat4.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operands of each filled row get a prefix of
            ' nombrechiffre followed by " x"; rows shown as "/" keep their existing labels.
            If chiffremultiple = 1 Then
                resultat4.m1.Text = nombrechiffre & " x"
                resultat4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat4.m3.Text = nombrechiffre & " x"
                    resultat4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat4.m5.Text = nombrechiffre & " x"
                    resultat4.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second try, only when the first found no anchor: place the tile 30 pixels to the left of
        ' a disabled even tile. Here the anchor's g code must be 1 to 4, its number goes to
        ' chiffre2g, and gauche is set to 1.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100 and tile dropped at Left
                                ' 165, Top 104 give differences of -5 and 4, so the tile snaps to
                                ' Left 170, Top 100.
                                If triangle48_3.Top - ctrl.Top <= 10 And triangle48_3.Top - ctrl.Top >= -10 And triangle48_3.Left - (ctrl.Left - 30) <= 10 And triangle48_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_3.Top = ctrl.Top
                                        triangle48_3.Left = ctrl.Left - 30
                                        triangle48_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbour for the left placement: a disabled even tile exactly 30 pixels
            ' further left at the same Top, whose d code must be 1 or 4 and whose number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_3.Left - 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour check, the same as in the first try, again writing chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle48_3.Top + 53 = ctrl3.Top And triangle48_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as in the first try, here for the left placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                    triangle48_3.Enabled = True
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    triangle48_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for the left placement: the anchor's g number meets this tile's d number (2),
            ' the left neighbour's d number meets this tile's g number (4), and the lower
            ' neighbour's h number meets chiffre1b (7); signs and operand order follow the same
            ' rules as the first window.
            If trg2 = 1 Then
                Dim resultat5 As New calculseul
                resultat5.Show()
                If operation = 1 Then
                    resultat5.chiffre1.Text = chiffre2g
                    resultat5.chiffre2.Text = chiffre1d
                    resultat5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat5.chiffre1.Text = chiffre2g
                        resultat5.chiffre2.Text = chiffre1d
                    Else
                        resultat5.chiffre1.Text = chiffre1d
                        resultat5.chiffre2.Text = chiffre2g
                    End If
                    resultat5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat5.chiffre1.Text = chiffre2g
                        resultat5.chiffre2.Text = chiffre1d
                    Else
                        resultat5.chiffre1.Text = chiffre1d
                        resultat5.chiffre2.Text = chiffre2g
                    End If
                    resultat5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat5.chiffre1.Text = chiffre2g
                        resultat5.chiffre2.Text = chiffre1d
                    Else
                        resultat5.chiffre1.Text = chiffre1d
                        resultat5.chiffre2.Text = chiffre2g
                    End If
                    resultat5.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat5.chiffre3.Text = chiffre3d
                        resultat5.chiffre4.Text = chiffre1g
                        resultat5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat5.chiffre3.Text = chiffre3d
                            resultat5.chiffre4.Text = chiffre1g
                        Else
                            resultat5.chiffre3.Text = chiffre1g
                            resultat5.chiffre4.Text = chiffre3d
                        End If
                        resultat5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat5.chiffre3.Text = chiffre3d
                            resultat5.chiffre4.Text = chiffre1g
                        Else
                            resultat5.chiffre3.Text = chiffre1g
                            resultat5.chiffre4.Text = chiffre3d
                        End If
                        resultat5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat5.chiffre3.Text = chiffre3d
                            resultat5.chiffre4.Text = chiffre1g
                        Else
                            resultat5.chiffre3.Text = chiffre1g
                            resultat5.chiffre4.Text = chiffre3d
                        End If
                        resultat5.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat5.chiffre5.Text = chiffre4h
                        resultat5.chiffre6.Text = chiffre1b
                        resultat5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat5.chiffre5.Text = chiffre4h
                            resultat5.chiffre6.Text = chiffre1b
                        Else
                            resultat5.chiffre5.Text = chiffre1b
                            resultat5.chiffre6.Text = chiffre4h
                        End If
                        resultat5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat5.chiffre5.Text = chiffre4h
                            resultat5.chiffre6.Text = chiffre1b
                        Else
                            resultat5.chiffre5.Text = chiffre1b
                            resultat5.chiffre6.Text = chiffre4h
                        End If
                        resultat5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat5.chiffre5.Text = chiffre4h
                            resultat5.chiffre6.Text = chiffre1b
                        Else
                            resultat5.chiffre5.Text = chiffre1b
                            resultat5.chiffre6.Text = chiffre4h
                        End If
                        resultat5.signe3.Text = ":"
                    End If
                End If
                ' Placeholders, the total box and the multiplier labels follow the same rules as
                ' in the first try's window.
                If trd2 = 0 Then
                    resultat5.chiffre3.Text = "/"
                    resultat5.chiffre4.Text = "/"
                    resultat5.resultat2.Text = "/"
                    resultat5.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat5.chiffre5.Text = "/"
                    resultat5.chiffre6.Text = "/"
                    resultat5.resultat3.Text = "/"
                    resultat5.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat5.total.Text = "/"
                    resultat5.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultat5.m1.Text = nombrechiffre & " x"
                    resultat5.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat5.m3.Text = nombrechiffre & " x"
                        resultat5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat5.m5.Text = nombrechiffre & " x"
                        resultat5.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third try, only when neither side placement found an anchor: put the tile 53 pixels
        ' above a disabled even tile whose h code is 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 centres the window on ctrl.Top - 53. Example: anchor
                                ' at Top 200, Left 120 and tile dropped at Top 150, Left 125 give
                                ' 150 - 200 + 53 = 3 and 5, so the tile snaps to Top 147, Left
                                ' 120.
                                If triangle48_3.Top - ctrl.Top + 53 <= 10 And triangle48_3.Top - ctrl.Top + 53 >= -10 And triangle48_3.Left - ctrl.Left <= 10 And triangle48_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle48_3.Top = ctrl.Top - 53
                                        triangle48_3.Left = ctrl.Left
                                        triangle48_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_3.Top = triangle48_2.Top
                                        triangle48_3.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbour to the left: exactly 30 pixels away at the same Top, d code 1 or 4,
            ' number into chiffre3d and flag trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_3.Left - 30 = ctrl2.Left And triangle48_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Side check to the right: exactly 30 pixels away at the same Top with a g code from 1
            ' to 4; it sets the same trd3 flag as the left check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle48_3.Left + 30 = ctrl3.Left And triangle48_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle48_3.Top = triangle48_2.Top
                                            triangle48_3.Left = triangle48_2.Left
                                            triangle48_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard again, for the raised placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_3.Top = ctrl4.Top And triangle48_3.Left = ctrl4.Left And ctrl4.Name <> "triangle48_3" Then
                                    triangle48_3.Enabled = True
                                    triangle48_3.Top = triangle48_2.Top
                                    triangle48_3.Left = triangle48_2.Left
                                    triangle48_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 of the raised placement pairs the anchor's h number with chiffre1b (7), and
            ' row 2 pairs the side number chiffre3d with chiffre1g (4).
            If trg3 = 1 Then
                Dim resultat6 As New calculseul
                resultat6.Show()
                If operation = 1 Then
                    resultat6.chiffre1.Text = chiffre2h
                    resultat6.chiffre2.Text = chiffre1b
                    resultat6.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        resultat6.chiffre1.Text = chiffre2h
                        resultat6.chiffre2.Text = chiffre1b
                    Else
                        resultat6.chiffre1.Text = chiffre1b
                        resultat6.chiffre2.Text = chiffre2h
                    End If
                    resultat6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat6.chiffre1.Text = chiffre2h
                        resultat6.chiffre2.Text = chiffre1b
                    Else
                        resultat6.chiffre1.Text = chiffre1b
                        resultat6.chiffre2.Text = chiffre2h
                    End If
                    resultat6.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        resultat6.chiffre1.Text = chiffre2h
                        resultat6.chiffre2.Text = chiffre1b
                    Else
                        resultat6.chiffre1.Text = chiffre1b
                        resultat6.chiffre2.Text = chiffre2h
                    End If
                    resultat6.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat6.chiffre3.Text = chiffre3d
                        resultat6.chiffre4.Text = chiffre1g
                        resultat6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat6.chiffre3.Text = chiffre3d
                            resultat6.chiffre4.Text = chiffre1g
                        Else
                            resultat6.chiffre3.Text = chiffre1g
                            resultat6.chiffre4.Text = chiffre3d
                        End If
                        resultat6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat6.chiffre3.Text = chiffre3d
                            resultat6.chiffre4.Text = chiffre1g
                        Else
                            resultat6.chiffre3.Text = chiffre1g
                            resultat6.chiffre4.Text = chiffre3d
                        End If
                        resultat6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat6.chiffre3.Text = chiffre3d
                            resultat6.chiffre4.Text = chiffre1g
                        Else
                            resultat6.chiffre3.Text = chiffre1g
                            resultat6.chiffre4.Text = chiffre3d
                        End If
                        resultat6.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat6.chiffre5.Text = chiffre4h
                        resultat6.chiffre6.Text = chiffre1b
                        resultat6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            resultat6.chiffre5.Text = chiffre4h
                            resultat6.chiffre6.Text = chiffre1b
                        Else
                            resultat6.chiffre5.Text = chiffre1b
                            resultat6.chiffre6.Text = chiffre4h
                        End If
                        resultat6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat6.chiffre5.Text = chiffre4h
                            resultat6.chiffre6.Text = chiffre1b
                        Else
                            resultat6.chiffre5.Text = chiffre1b
                            resultat6.chiffre6.Text = chiffre4h
                        End If
                        resultat6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat6.chiffre5.Text = chiffre4h
                            resultat6.chiffre6.Text = chiffre1b
                        Else
                            resultat6.chiffre5.Text = chiffre1b
                            resultat6.chiffre6.Text = chiffre4h
                        End If
                        resultat6.signe3.Text = ":"
                    End If
                End If
                ' Missing rows become "/" with disabled boxes, as in the other two windows.
                If trd3 = 0 Then
                    resultat6.chiffre3.Text = "/"
                    resultat6.chiffre4.Text = "/"
                    resultat6.resultat2.Text = "/"
                    resultat6.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat6.chiffre5.Text = "/"
                    resultat6.chiffre6.Text = "/"
                    resultat6.resultat3.Text = "/"
                    resultat6.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat6.total.Text = "/"
                    resultat6.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultat6.m1.Text = nombrechiffre & " x"
                    resultat6.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat6.m3.Text = nombrechiffre & " x"
                        resultat6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat6.m5.Text = nombrechiffre & " x"
                        resultat6.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' A snap by any of the three placements counts as one more placed tile, shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No placement snapped and nothing rejected the drop, so the tile landed near no anchor
        ' and returns to triangle48_2's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_3.Top = triangle48_2.Top
            triangle48_3.Left = triangle48_2.Left
        End If
    End Sub


End Class
