' Handles the release of one draggable triangle tile on Panel1. The tile snaps beside or above a
' tile that is already placed when the touching edge colours agree; otherwise it goes back to the
' position of triangle4_2. Placed tiles are the disabled controls named triangleN_2, triangleN_4
' or triangleN_6. Their edge colours and digits are read by building a key in couleur1 or chiffre,
' calling couleur_triangle or chiffrage, and then reading couleur, chiffreg, chiffred or chiffreh.
' Three placements are tried in turn, and each has the same steps: find an anchor within 10
' pixels, check the other neighbours at exact offsets, then refuse the spot if it is already
' taken. A placement that survives opens a calculseul window filled with one to three arithmetic
' pairs, chosen by the shared operation setting, and increments compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Mouse-up for tile triangle4_5. It first handles the button, then, unless it was the right
    ''' one, tries to snap the tile next to a placed tile. It tries, in this order: to the right of
    ''' a placed tile, to its left, then above it. At most one of these placements happens per
    ''' release. A successful placement opens a calculseul exercise window and bumps the tile
    ''' counter. A colour mismatch or an occupied slot sends the tile back to triangle4_2's position
    ''' and leaves without counting.
    ''' </summary>
    Private Sub triangle4_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_5.MouseUpEvent
        ' Button 2 (right) swaps this tile for triangle4_6 and brings that one to the front. The
        ' drop logic below does not run for triangle4_5.
        If e.button = 2 Then
            triangle4_5.Visible = False
            triangle4_6.Visible = True
            triangle4_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button, apart from the right one
        ' handled above, still falls through to the drop logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep their values between
        ' releases. Clearing them makes each release start with no placement and no neighbour
        ' found. Suffix 1 marks the right-of-anchor attempt, 2 the left-of-anchor attempt and 3
        ' the above-anchor attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed digits of this tile, one per side suffix g, d and b. Every exercise row puts a
        ' neighbour's digit beside one of these.
        chiffre1g = 6
        chiffre1d = 8
        chiffre1b = 1

        ' Phase one scans every name triangleN_2, triangleN_4 and triangleN_6 for N from 1 to 61.
        ' It looks for an anchor whose slot, 30 pixels to its right at the same height, is near
        ' this tile.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' Each name is matched by walking all of Panel1's controls, so a name with no
                ' control is skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. Among them, only tiles whose top is
                        ' above socle1's top minus one tile height can serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. For example, triangle12_4 gives couleur1 = "coul12_4d".
                            ' The d suffix is used when this tile lands to the anchor's right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call, so couleur1 has to be set
                            ' before it.
                            couleur_triangle()
                            ' Both offsets from the target slot must lie within 10 pixels either
                            ' way. Example: an anchor at Left 100, Top 200 gives the slot Left
                            ' 130, Top 200. A tile at Left 137, Top 195 differs by 7 and -5, so it
                            ' snaps.
                            If triangle4_5.Top - ctrl.Top <= 10 And triangle4_5.Top - ctrl.Top >= -10 And triangle4_5.Left - (ctrl.Left + 30) <= 10 And triangle4_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 or 4 accept this side. Any other code sends
                                ' the tile back at once, even if a later anchor in the scan would
                                ' have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre is set before chiffrage() and chiffred is copied
                                    ' right after. This keeps the anchor's digit for the first
                                    ' exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps exactly onto the slot. The loop does not stop
                                    ' here, so later anchors are compared with this snapped
                                    ' position.
                                    triangle4_5.Top = ctrl.Top
                                    triangle4_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' mark the scans use to recognise anchors and neighbours.
                                    triangle4_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile was never disabled on this branch, so only its
                                    ' position is restored.
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After a snap, look for a placed tile exactly 30 pixels to the right at the same Top.
        ' This uses exact equality, with no tolerance.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix is used for the neighbour lying to this tile's
                                ' right.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle4_5.Left + 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then
                                    ' Codes 1 or 4 accept this side. A mismatch undoes the snap
                                    ' and re-enables the tile, so it is no longer treated as
                                    ' placed.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's digit is kept for the second exercise
                                        ' row, and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        triangle4_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next, look for a placed tile exactly 53 pixels below at the same Left. Its h key must
        ' give code 3 or 4, and its digit fills the third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: a tile at Top 200 and Left 130 matches a neighbour at
                                ' Top 253 and Left 130.
                                If triangle4_5.Top + 53 = ctrl3.Top And triangle4_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        triangle4_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This occupancy check runs even when nothing snapped. It scans names with odd suffix 1, 3
        ' or 5. If a disabled tile other than this one sits at exactly this tile's position, the
        ' placement is cancelled before any window opens or the counter moves.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left _
                            And Not ctrl4.Name = "triangle4_5" Then
                                triangle4_5.Enabled = True
                                triangle4_5.Top = triangle4_2.Top
                                triangle4_5.Left = triangle4_2.Left
                                triangle4_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-of-anchor placement stands. The calculseul window is shown first, and its
        ' fields are filled afterwards while it is open.
        If trg1 = 1 Then
            Dim caseg As New calculseul
            caseg.Show()

            ' operation picks the sign. With 1 the anchor digit comes first; 2 and 4 put the
            ' larger value first, judged by >; 3 picks the order at random. Example with operation
            ' 2, chiffre2d 3 and chiffre1g 6: chiffre1 shows 6, chiffre2 shows 3 and the sign is
            ' "-". Any other operation value leaves the row unfilled.
            If operation = 1 Then
                caseg.chiffre1.Text = chiffre2d
                caseg.chiffre2.Text = chiffre1g
                caseg.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    caseg.chiffre1.Text = chiffre2d
                    caseg.chiffre2.Text = chiffre1g
                Else
                    caseg.chiffre1.Text = chiffre1g
                    caseg.chiffre2.Text = chiffre2d
                End If
                caseg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0,1), so
                ' 2*Rnd()+1 lies in [1,3), and Int makes mul either 1 or 2 with about equal
                ' chance.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    caseg.chiffre1.Text = chiffre2d
                    caseg.chiffre2.Text = chiffre1g
                Else
                    caseg.chiffre1.Text = chiffre1g
                    caseg.chiffre2.Text = chiffre2d
                End If
                caseg.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    caseg.chiffre1.Text = chiffre2d
                    caseg.chiffre2.Text = chiffre1g
                Else
                    caseg.chiffre1.Text = chiffre1g
                    caseg.chiffre2.Text = chiffre2d
                End If
                caseg.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's g digit with this tile's d digit.
            If trd1 = 1 Then
                If operation = 1 Then
                    caseg.chiffre3.Text = chiffre3g
                    caseg.chiffre4.Text = chiffre1d
                    caseg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        caseg.chiffre3.Text = chiffre3g
                        caseg.chiffre4.Text = chiffre1d
                    Else
                        caseg.chiffre3.Text = chiffre1d
                        caseg.chiffre4.Text = chiffre3g
                    End If
                    caseg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own order, so the rows of one window can differ.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        caseg.chiffre3.Text = chiffre3g
                        caseg.chiffre4.Text = chiffre1d
                    Else
                        caseg.chiffre3.Text = chiffre1d
                        caseg.chiffre4.Text = chiffre3g
                    End If
                    caseg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        caseg.chiffre3.Text = chiffre3g
                        caseg.chiffre4.Text = chiffre1d
                    Else
                        caseg.chiffre3.Text = chiffre1d
                        caseg.chiffre4.Text = chiffre3g
                    End If
                    caseg.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the neighbour below was found. It pairs that
            ' neighbour's h digit with this tile's b digit.
            If trh1 = 1 Then
                If operation = 1 Then
                    caseg.chiffre5.Text = chiffre4h
                    caseg.chiffre6.Text = chiffre1b
                    caseg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        caseg.chiffre5.Text = chiffre4h
                        caseg.chiffre6.Text = chiffre1b
                    Else
                        caseg.chiffre5.Text = chiffre1b
                        caseg.chiffre6.Text = chiffre4h
                    End If
                    caseg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        caseg.chiffre5.Text = chiffre4h
                        caseg.chiffre6.Text = chiffre1b
                    Else
                        caseg.chiffre5.Text = chiffre1b
                        caseg.chiffre6.Text = chiffre4h
                    End If
                    caseg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        caseg.chiffre5.Text = chiffre4h
                        caseg.chiffre6.Text = chiffre1b
                    Else
                        caseg.chiffre5.Text = chiffre1b
                        caseg.chiffre6.Text = chiffre4h
                    End If
                    caseg.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour show "/" and have their result boxes disabled, so nothing can
            ' be typed there.
            If trd1 = 0 Then
                caseg.chiffre3.Text = "/"
                caseg.chiffre4.Text = "/"
                caseg.resultat2.Text = "/"
                caseg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                caseg.chiffre5.Text = "/"
                caseg.chiffre6.Text = "/"
                caseg.resultat3.Text = "/"
                caseg.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are empty, which leaves the first row as
            ' the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                caseg.total.Text = "/"
                caseg.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of an active row gets nombrechiffre
            ' followed by " x". Rows shown as "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                caseg.m1.Text = nombrechiffre & " " + "x"
                caseg.m2.Text = nombrechiffre & " " + "x"
                If trd1 = 1 Then
                    caseg.m3.Text = nombrechiffre & " " + "x"
                    caseg.m4.Text = nombrechiffre & " " + "x"
                End If
                If trh1 = 1 Then
                    caseg.m5.Text = nombrechiffre & " " + "x"
                    caseg.m6.Text = nombrechiffre & " " + "x"
                End If
            End If
        End If

        ' Phase two runs only if phase one placed nothing. It is the same scan, but the target
        ' slot is 30 pixels left of the anchor, and the anchor's g key must give code 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100 gives the slot Left 70. A tile at
                                ' Left 62 is 8 pixels away, so it snaps to Left 70 if its Top is
                                ' also within 10 pixels.
                                If triangle4_5.Top - ctrl.Top <= 10 And triangle4_5.Top - ctrl.Top >= -10 And triangle4_5.Left - (ctrl.Left - 30) <= 10 And triangle4_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_5.Top = ctrl.Top
                                        triangle4_5.Left = ctrl.Left - 30
                                        triangle4_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This mirrors the neighbour check of phase one. A placed tile exactly 30 pixels to
            ' the left must give d code 2 or 4, and its digit later pairs with this tile's g
            ' digit.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: a tile snapped to Left 70 matches a neighbour at
                                    ' Left 40 with the same Top.
                                    If triangle4_5.Left - 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour below is checked by the same rule as in phase one. Both phases write
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle4_5.Top + 53 = ctrl3.Top And triangle4_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupancy check is repeated here, so a phase-two snap onto a taken spot is
            ' undone as well.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left _
                                And Not ctrl4.Name = "triangle4_5" Then
                                    triangle4_5.Enabled = True
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    triangle4_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Phase-two window. The first row pairs the anchor's g digit with this tile's d digit.
            ' When trd2 is set, the second row pairs the left neighbour's d digit with this tile's
            ' g digit.
            If trg2 = 1 Then
                Dim cased As New calculseul
                cased.Show()

                If operation = 1 Then
                    cased.chiffre1.Text = chiffre2g
                    cased.chiffre2.Text = chiffre1d
                    cased.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cased.chiffre1.Text = chiffre2g
                        cased.chiffre2.Text = chiffre1d
                    Else
                        cased.chiffre1.Text = chiffre1d
                        cased.chiffre2.Text = chiffre2g
                    End If
                    cased.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        cased.chiffre1.Text = chiffre2g
                        cased.chiffre2.Text = chiffre1d
                    Else
                        cased.chiffre1.Text = chiffre1d
                        cased.chiffre2.Text = chiffre2g
                    End If
                    cased.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cased.chiffre1.Text = chiffre2g
                        cased.chiffre2.Text = chiffre1d
                    Else
                        cased.chiffre1.Text = chiffre1d
                        cased.chiffre2.Text = chiffre2g
                    End If
                    cased.signe1.Text = ":"
                End If

                ' The second row follows the same operation rules as the first row.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cased.chiffre3.Text = chiffre3d
                        cased.chiffre4.Text = chiffre1g
                        cased.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cased.chiffre3.Text = chiffre3d
                            cased.chiffre4.Text = chiffre1g
                        Else
                            cased.chiffre3.Text = chiffre1g
                            cased.chiffre4.Text = chiffre3d
                        End If
                        cased.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cased.chiffre3.Text = chiffre3d
                            cased.chiffre4.Text = chiffre1g
                        Else
                            cased.chiffre3.Text = chiffre1g
                            cased.chiffre4.Text = chiffre3d
                        End If
                        cased.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cased.chiffre3.Text = chiffre3d
                            cased.chiffre4.Text = chiffre1g
                        Else
                            cased.chiffre3.Text = chiffre1g
                            cased.chiffre4.Text = chiffre3d
                        End If
                        cased.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        cased.chiffre5.Text = chiffre4h
                        cased.chiffre6.Text = chiffre1b
                        cased.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cased.chiffre5.Text = chiffre4h
                            cased.chiffre6.Text = chiffre1b
                        Else
                            cased.chiffre5.Text = chiffre1b
                            cased.chiffre6.Text = chiffre4h
                        End If
                        cased.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            cased.chiffre5.Text = chiffre4h
                            cased.chiffre6.Text = chiffre1b
                        Else
                            cased.chiffre5.Text = chiffre1b
                            cased.chiffre6.Text = chiffre4h
                        End If
                        cased.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cased.chiffre5.Text = chiffre4h
                            cased.chiffre6.Text = chiffre1b
                        Else
                            cased.chiffre5.Text = chiffre1b
                            cased.chiffre6.Text = chiffre4h
                        End If
                        cased.signe3.Text = ":"
                    End If
                End If

                ' As in phase one, the rows with no neighbour become "/" and their result boxes
                ' are disabled.
                If trd2 = 0 Then
                    cased.chiffre3.Text = "/"
                    cased.chiffre4.Text = "/"
                    cased.resultat2.Text = "/"
                    cased.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cased.chiffre5.Text = "/"
                    cased.chiffre6.Text = "/"
                    cased.resultat3.Text = "/"
                    cased.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cased.total.Text = "/"
                    cased.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    cased.m1.Text = nombrechiffre & " " + "x"
                    cased.m2.Text = nombrechiffre & " " + "x"
                    If trd2 = 1 Then
                        cased.m3.Text = nombrechiffre & " " + "x"
                        cased.m4.Text = nombrechiffre & " " + "x"
                    End If
                    If trh2 = 1 Then
                        cased.m5.Text = nombrechiffre & " " + "x"
                        cased.m6.Text = nombrechiffre & " " + "x"
                    End If
                End If
            End If
        End If

        ' Phase three runs only if neither side placement happened. The target slot is 53 pixels
        ' above the anchor at the same Left, and the anchor's h key must give code 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300 gives the slot Top 247. A tile
                                ' with Top from 237 to 257, and Left within 10 pixels of the
                                ' anchor, snaps to Top 247.
                                If triangle4_5.Top - ctrl.Top + 53 <= 10 And triangle4_5.Top - ctrl.Top + 53 >= -10 And triangle4_5.Left - ctrl.Left <= 10 And triangle4_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is moved to exactly 53 pixels above the anchor
                                        ' and disabled, so the neighbour checks below can use
                                        ' exact offsets.
                                        triangle4_5.Top = ctrl.Top - 53
                                        triangle4_5.Left = ctrl.Left
                                        triangle4_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After an above-placement, a placed tile exactly 30 pixels to the left must give d
            ' code 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle4_5.Left - 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed tile exactly 30 pixels to the right is checked on its g key and must give
            ' code 1 or 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle4_5.Left + 30 = ctrl3.Left And triangle4_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Occupancy check for the above-placement, with the same rule as after the other two
            ' phases.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left _
                                And Not ctrl4.Name = "triangle4_5" Then
                                    triangle4_5.Enabled = True
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    triangle4_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Phase-three window. The first row pairs the anchor's h digit with this tile's b
            ' digit. When trd3 is set, the second row pairs chiffre3d with this tile's g digit.
            If trg3 = 1 Then
                Dim casee As New calculseul
                casee.Show()

                If operation = 1 Then
                    casee.chiffre1.Text = chiffre2h
                    casee.chiffre2.Text = chiffre1b
                    casee.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        casee.chiffre1.Text = chiffre2h
                        casee.chiffre2.Text = chiffre1b
                    Else
                        casee.chiffre1.Text = chiffre1b
                        casee.chiffre2.Text = chiffre2h
                    End If
                    casee.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        casee.chiffre1.Text = chiffre2h
                        casee.chiffre2.Text = chiffre1b
                    Else
                        casee.chiffre1.Text = chiffre1b
                        casee.chiffre2.Text = chiffre2h
                    End If
                    casee.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        casee.chiffre1.Text = chiffre2h
                        casee.chiffre2.Text = chiffre1b
                    Else
                        casee.chiffre1.Text = chiffre1b
                        casee.chiffre2.Text = chiffre2h
                    End If
                    casee.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        casee.chiffre3.Text = chiffre3d
                        casee.chiffre4.Text = chiffre1g
                        casee.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            casee.chiffre3.Text = chiffre3d
                            casee.chiffre4.Text = chiffre1g
                        Else
                            casee.chiffre3.Text = chiffre1g
                            casee.chiffre4.Text = chiffre3d
                        End If
                        casee.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            casee.chiffre3.Text = chiffre3d
                            casee.chiffre4.Text = chiffre1g
                        Else
                            casee.chiffre3.Text = chiffre1g
                            casee.chiffre4.Text = chiffre3d
                        End If
                        casee.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            casee.chiffre3.Text = chiffre3d
                            casee.chiffre4.Text = chiffre1g
                        Else
                            casee.chiffre3.Text = chiffre1g
                            casee.chiffre4.Text = chiffre3d
                        End If
                        casee.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        casee.chiffre5.Text = chiffre4h
                        casee.chiffre6.Text = chiffre1b
                        casee.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            casee.chiffre5.Text = chiffre4h
                            casee.chiffre6.Text = chiffre1b
                        Else
                            casee.chiffre5.Text = chiffre1b
                            casee.chiffre6.Text = chiffre4h
                        End If
                        casee.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            casee.chiffre5.Text = chiffre4h
                            casee.chiffre6.Text = chiffre1b
                        Else
                            casee.chiffre5.Text = chiffre1b
                            casee.chiffre6.Text = chiffre4h
                        End If
                        casee.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            casee.chiffre5.Text = chiffre4h
                            casee.chiffre6.Text = chiffre1b
                        Else
                            casee.chiffre5.Text = chiffre1b
                            casee.chiffre6.Text = chiffre4h
                        End If
                        casee.signe3.Text = ":"
                    End If
                End If

                ' The rows with no neighbour are blanked in the same way as in the other two
                ' windows.
                If trd3 = 0 Then
                    casee.chiffre3.Text = "/"
                    casee.chiffre4.Text = "/"
                    casee.resultat2.Text = "/"
                    casee.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    casee.chiffre5.Text = "/"
                    casee.chiffre6.Text = "/"
                    casee.resultat3.Text = "/"
                    casee.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    casee.total.Text = "/"
                    casee.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    casee.m1.Text = nombrechiffre & " " + "x"
                    casee.m2.Text = nombrechiffre & " " + "x"
                    If trd3 = 1 Then
                        casee.m3.Text = nombrechiffre & " " + "x"
                        casee.m4.Text = nombrechiffre & " " + "x"
                    End If
                    If trh3 = 1 Then
                        casee.m5.Text = nombrechiffre & " " + "x"
                        casee.m6.Text = nombrechiffre & " " + "x"
                    End If
                End If
            End If
        End If

        ' Nothing was placed, so the tile goes back to triangle4_2's position and its Enabled
        ' state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_5.Top = triangle4_2.Top
            triangle4_5.Left = triangle4_2.Left
        End If
        ' At most one of the three flags can be 1 here, because each phase runs only when the
        ' earlier ones set nothing. The counter therefore grows by one per successful release, and
        ' compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
