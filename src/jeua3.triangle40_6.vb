' Handles the mouse release on the draggable triangle40_6 piece in Panel1. A right click swaps the
' piece for triangle40_1; a release with any other button tries to attach it to a piece that is
' already placed. Attachment is tried in a fixed order: to the right of a placed piece, then to
' its left, then below it. Each attempt snaps the piece within 10 units, checks the touching
' side's couleur value, checks the other neighbours at exact offsets and rejects any exact
' overlap. Every rejection sends the piece back to triangle40_1's position and leaves the sub.
' Only an accepted drop opens a calculseul window, fills it with up to three operations built from
' the touching numbers and the shared operation, chiffremultiple and nombrechiffre settings, and
' increases the placed-piece counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The event arguments come from the AxTransPicture ActiveX control, whose button field uses
    ''' the usual mouse codes: 1 for left and 2 for right.
    ''' </summary>
    Private Sub triangle40_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_6.MouseUpEvent

        ' A right release hides this piece and shows triangle40_1 on top of the other controls in
        ' its place. It leaves before any placement check, so the flags, counters and piece
        ' position are not touched.
        If e.button = 2 Then
            triangle40_6.Visible = False
            triangle40_1.Visible = True
            triangle40_1.BringToFront()
            Exit Sub
        End If

        ' A left release clears the shared _mouseDown drag flag. A release with any other
        ' non-right button skips this step but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' negatif holds the result of each exact-overlap test in the three overlap scans.
        Dim negatif As Boolean
        ' All nine flags are reset on every release because they are shared fields. trg1, trg2 and
        ' trg3 record which attachment mode succeeded (right of, left of or below a placed piece).
        ' trd and trh record whether that mode's second and third neighbour was found. Stale
        ' values from an earlier drop would otherwise open rows in the window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side numbers: 8 on g and d, and 7 on h. Each row of the
        ' window pairs one of them with the number read from a neighbour's touching side.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1h = 7
        ' c2 and c3 are created only in the second and third attachment modes. The first mode uses
        ' its own local c1.
        Dim c2, c3 As calculseul
        ' Mode 1 scan. It builds every name triangleA_B with A from 1 to 61 and B in 1, 3 and 5,
        ' which gives 183 names. For each name it searches all of Panel1's controls for one with
        ' that name.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, because this sub disables
                        ' triangle40_6 itself once it snaps. The piece's Top must also be above
                        ' socle1 by more than triangle1_1's height. For example, socle1.Top 400
                        ' and a height of 50 accept only Top values below 350.
                        If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix. So
                            ' "triangle12_3" gives "12_3", and couleur1 becomes "coul12_3d".
                            ' couleur_triangle is called after couleur1 is set, and couleur is
                            ' read after that call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap test: this piece must be within 10 units, on both axes, of the
                            ' point 30 to the right of the candidate. Example: a candidate at Left
                            ' 100, Top 200 and the piece at Left 127, Top 195 give differences of
                            ' -3 and -5. The piece then snaps to Left 130, Top 200.
                            If triangle40_6.Top - ctrl.Top <= 10 And triangle40_6.Top - ctrl.Top >= -10 And (triangle40_6.Left - (ctrl.Left + 30) <= 10 And triangle40_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' On the candidate's d side only couleur 1 or 4 is accepted. The
                                ' first candidate in snap range with any other value sends the
                                ' piece back and ends the drop, whatever later candidates in the
                                ' scan hold.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre set to the same key, and
                                    ' its result is read from chiffred. The value is copied into
                                    ' chiffre2d because later neighbour scans call chiffrage
                                    ' again.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact offsets lets the neighbour and overlap
                                    ' scans below use strict equality instead of the 10-unit
                                    ' window. Disabling the piece marks it as placed under the
                                    ' same test this scan applies to other controls.
                                    triangle40_6.Top = ctrl.Top
                                    triangle40_6.Left = ctrl.Left + 30
                                    triangle40_6.Enabled = False
                                    ' Setting trg1 to 1 skips modes 2 and 3 and turns on the two
                                    ' mode-1 neighbour scans.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle40_1's
                                    ' position. Unlike the neighbour rejections below, this branch
                                    ' does not touch Enabled.
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Mode 1 right-neighbour scan. A placed piece exactly 30 to the right, at the same Top,
        ' touches this piece's d side with its own g side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Strict equality works because the snap set exact coordinates.
                                ' For example, a piece snapped to Left 130 matches only a placed
                                ' piece at Left 160 with the same Top.
                                If triangle40_6.Left + 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                    ' The neighbour's g side must have couleur 2 or 4. Otherwise
                                    ' the snap's Enabled = False is undone, the piece goes back,
                                    ' and the sub ends before any window opens.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand candidate of the
                                        ' second row (chiffre3 and chiffre4), and trd1 switches
                                        ' that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        triangle40_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Mode 1 upper-neighbour scan. A placed piece exactly 53 above at the same Left faces this
        ' piece's h number with its own b side.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: this piece at Top 300, Left 130 matches a placed piece
                                ' at Top 247, Left 130.
                                If triangle40_6.Top - 53 = ctrl3.Top And triangle40_6.Left = ctrl3.Left Then
                                    ' The b side must have couleur 3 or 4. The value goes to
                                    ' chiffre4b for the third row, and trh1 switches that row on.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        triangle40_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap scan over even-suffixed names (triangleN_2, _4 and _6). Any disabled one sitting
        ' at exactly this piece's Top and Left rejects the drop. The scan runs even when trg1 is
        ' 0, and then compares against the unsnapped drop position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle40_6 ends in 6, so this loop
                            ' reaches it. After a snap it is disabled and trivially shares its own
                            ' position.
                            negatif = triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6"
                            If negatif = True Then
                                ' On rejection the piece, which the snap may have disabled, is
                                ' enabled again and moved back to triangle40_1's position.
                                triangle40_6.Enabled = True
                                triangle40_6.Top = triangle40_1.Top
                                triangle40_6.Left = triangle40_1.Left
                                triangle40_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The calculseul window opens only if no earlier check left the sub. Each row pairs a
        ' neighbour's number with this piece's number for the facing side.
        If trg1 = 1 Then
            Dim c1 As New calculseul
            c1.Show()
            ' operation picks one sign used by all three rows. 1 adds in a fixed order, with
            ' chiffre2d first. For example, chiffre2d 5 gives "5 + 8".
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            Else
                ' For subtraction, chiffre2d goes first only when it compares greater than
                ' chiffre1g, otherwise chiffre1g goes first. For example, 5 against 8 shows 8 - 5.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        c1.chiffre1.Text = chiffre2d
                        c1.chiffre2.Text = chiffre1g
                    Else
                        c1.chiffre1.Text = chiffre1g
                        c1.chiffre2.Text = chiffre2d
                    End If
                    c1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1
                        ' lies in [1, 3) and Int yields 1 or 2. For example, Rnd 0.7 gives 2.4 and
                        ' then 2, which puts chiffre1g first. Randomize reseeds from the system
                        ' timer before each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c1.chiffre1.Text = chiffre2d
                            c1.chiffre2.Text = chiffre1g
                        Else
                            c1.chiffre1.Text = chiffre1g
                            c1.chiffre2.Text = chiffre2d
                        End If
                        c1.signe1.Text = "x"
                    Else
                        ' Division orders its pair like subtraction. Any operation value other
                        ' than 1 to 4 leaves signe1 and the first pair as the new form created
                        ' them.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                c1.chiffre1.Text = chiffre2d
                                c1.chiffre2.Text = chiffre1g
                            Else
                                c1.chiffre1.Text = chiffre1g
                                c1.chiffre2.Text = chiffre2d
                            End If
                            c1.signe1.Text = ":"

                        End If
                    End If
                End If
            End If
            ' The second row exists only if a right neighbour was found. Its g number, chiffre3g,
            ' pairs with this piece's chiffre1d under the same operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            c1.chiffre3.Text = chiffre3g
                            c1.chiffre4.Text = chiffre1d
                        Else
                            c1.chiffre3.Text = chiffre1d
                            c1.chiffre4.Text = chiffre3g
                        End If
                        c1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each randomized row draws its own order independently, so the rows
                            ' of one window can come out in different orders.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                c1.chiffre3.Text = chiffre3g
                                c1.chiffre4.Text = chiffre1d
                            Else
                                c1.chiffre3.Text = chiffre1d
                                c1.chiffre4.Text = chiffre3g
                            End If
                            c1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    c1.chiffre3.Text = chiffre3g
                                    c1.chiffre4.Text = chiffre1d
                                Else
                                    c1.chiffre3.Text = chiffre1d
                                    c1.chiffre4.Text = chiffre3g
                                End If
                                c1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' The third row comes from the upper neighbour: chiffre4b pairs with chiffre1h, again
            ' under the shared operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4b
                    c1.chiffre6.Text = chiffre1h
                    c1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c1.chiffre5.Text = chiffre4b
                            c1.chiffre6.Text = chiffre1h
                        Else
                            c1.chiffre5.Text = chiffre1h
                            c1.chiffre6.Text = chiffre4b
                        End If
                        c1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                c1.chiffre5.Text = chiffre4b
                                c1.chiffre6.Text = chiffre1h
                            Else
                                c1.chiffre5.Text = chiffre1h
                                c1.chiffre6.Text = chiffre4b
                            End If
                            c1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    c1.chiffre5.Text = chiffre4b
                                    c1.chiffre6.Text = chiffre1h
                                Else
                                    c1.chiffre5.Text = chiffre1h
                                    c1.chiffre6.Text = chiffre4b
                                End If
                                c1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If

            End If
            ' A row with no neighbour shows "/" in both operands and its result, and its result
            ' box is disabled, so no answer can be typed there.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when the first row stands alone. With at least one
            ' extra row it stays open.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active operand label gets nombrechiffre followed by
            ' " x". m1 and m2 always belong to the first row; m3 to m6 are filled only for rows
            ' that exist.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Mode 2 runs only when mode 1 attached nothing. The piece snaps 30 to the left of a
        ' placed piece, so the candidate's g side meets this piece's d side. Sides and offsets
        ' mirror mode 1.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 200, Top 200 and the piece at Left
                                ' 176, Top 204 give 176 - 170 = 6 and a Top difference of 4, both
                                ' within 10. The piece then snaps to Left 170, Top 200.
                                If triangle40_6.Top - ctrl.Top <= 10 And triangle40_6.Top - ctrl.Top >= -10 And triangle40_6.Left - (ctrl.Left - 30) <= 10 And triangle40_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' On the candidate's g side only couleur 2 or 4 is accepted.
                                    ' The first in-range mismatch sends the piece back without
                                    ' changing Enabled.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_6.Top = ctrl.Top
                                        triangle40_6.Left = ctrl.Left - 30
                                        triangle40_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode. This sub neither
                                        ' reads nor clears it.
                                        gauche = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 2 left-neighbour scan. A placed piece exactly 30 further left, at the same Top,
            ' must show couleur 1 or 4 on its d side. Its number, chiffre3d, pairs with chiffre1g
            ' in the second row.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: a piece snapped to Left 170 matches only a placed
                                    ' piece at Left 140 with the same Top.
                                    If triangle40_6.Left - 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Mode 2 upper-neighbour scan, identical to mode 1's: 53 above at the same Left, b
            ' side couleur 3 or 4. chiffre4b is reused, and only one mode ever fills it per
            ' release.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle40_6.Top - 53 = ctrl3.Top And triangle40_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap scan as in mode 1. When no mode-2 candidate snapped, it checks the
            ' raw drop position, and the scan in mode 3 repeats that check.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                negatif = triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6"
                                If negatif = True Then
                                    triangle40_6.Enabled = True
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    triangle40_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 2 window. The first row pairs chiffre2g with chiffre1d, the second chiffre3d
            ' with chiffre1g and the third chiffre4b with chiffre1h. Signs and ordering follow the
            ' same operation rules as mode 1.
            If trg2 = 1 Then
                c2 = New calculseul
                c2.Show()
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            c2.chiffre1.Text = chiffre2g
                            c2.chiffre2.Text = chiffre1d
                        Else
                            c2.chiffre1.Text = chiffre1d
                            c2.chiffre2.Text = chiffre2g
                        End If
                        c2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                c2.chiffre1.Text = chiffre2g
                                c2.chiffre2.Text = chiffre1d
                            Else
                                c2.chiffre1.Text = chiffre1d
                                c2.chiffre2.Text = chiffre2g
                            End If
                            c2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    c2.chiffre1.Text = chiffre2g
                                    c2.chiffre2.Text = chiffre1d
                                Else
                                    c2.chiffre1.Text = chiffre1d
                                    c2.chiffre2.Text = chiffre2g
                                End If
                                c2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row depends on trd2, the left-neighbour flag, and compares chiffre3d
                ' against chiffre1g when choosing the order.
                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                c2.chiffre3.Text = chiffre3d
                                c2.chiffre4.Text = chiffre1g
                            Else
                                c2.chiffre3.Text = chiffre1g
                                c2.chiffre4.Text = chiffre3d
                            End If
                            c2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    c2.chiffre3.Text = chiffre3d
                                    c2.chiffre4.Text = chiffre1g
                                Else
                                    c2.chiffre3.Text = chiffre1g
                                    c2.chiffre4.Text = chiffre3d
                                End If
                                c2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        c2.chiffre3.Text = chiffre3d
                                        c2.chiffre4.Text = chiffre1g
                                    Else
                                        c2.chiffre3.Text = chiffre1g
                                        c2.chiffre4.Text = chiffre3d
                                    End If
                                    c2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The third row depends on trh2, the upper-neighbour flag, and uses the same
                ' chiffre4b and chiffre1h pair as mode 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4b
                        c2.chiffre6.Text = chiffre1h
                        c2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                c2.chiffre5.Text = chiffre4b
                                c2.chiffre6.Text = chiffre1h
                            Else
                                c2.chiffre5.Text = chiffre1h
                                c2.chiffre6.Text = chiffre4b
                            End If
                            c2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    c2.chiffre5.Text = chiffre4b
                                    c2.chiffre6.Text = chiffre1h
                                Else
                                    c2.chiffre5.Text = chiffre1h
                                    c2.chiffre6.Text = chiffre4b
                                End If
                                c2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        c2.chiffre5.Text = chiffre4b
                                        c2.chiffre6.Text = chiffre1h
                                    Else
                                        c2.chiffre5.Text = chiffre1h
                                        c2.chiffre6.Text = chiffre4b
                                    End If
                                    c2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If

                End If
                ' Missing rows, the total box and the multiplier labels are handled exactly as in
                ' mode 1, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Mode 3 runs only when neither side attachment happened. The piece snaps 53 below a
        ' placed piece at the same Left, pairing the candidate's b side with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: a candidate at Top 100, Left 300 and the piece at Top
                                ' 150, Left 305 give 150 - 100 - 53 = -3 and a Left difference of
                                ' 5. The piece then snaps to Top 153, Left 300.
                                If triangle40_6.Top - ctrl.Top - 53 <= 10 And triangle40_6.Top - ctrl.Top - 53 >= -10 And (triangle40_6.Left - ctrl.Left <= 10 And triangle40_6.Left - ctrl.Left >= -10) Then
                                    ' On the candidate's b side only couleur 3 or 4 is accepted.
                                    ' The first in-range mismatch returns the piece and ends the
                                    ' drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle40_6.Top = ctrl.Top + 53
                                        triangle40_6.Left = ctrl.Left
                                        triangle40_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 3 left-neighbour scan for the lowered piece. A placed piece 30 to the left, at
            ' the same Top, must show couleur 1 or 4 on its d side. Its number, chiffre3d, pairs
            ' with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle40_6.Left - 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Mode 3 right-neighbour scan. A placed piece 30 to the right must show couleur 2 or 4
            ' on its g side. Its number, chiffre4g, fills the third row against chiffre1d. In this
            ' mode the third row is a side neighbour, and the piece above is the candidate itself.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle40_6.Left + 30 = ctrl3.Left And triangle40_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The final overlap scan rejects any disabled even-suffixed piece other than this one
            ' at exactly the same position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                negatif = triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6"
                                If negatif = True Then
                                    triangle40_6.Enabled = True
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    triangle40_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 3 window. The first row pairs chiffre2b with chiffre1h, the second chiffre3d
            ' with chiffre1g and the third chiffre4g with chiffre1d, under the same operation
            ' rules.
            If trg3 = 1 Then
                c3 = New calculseul
                c3.Show()
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2b
                    c3.chiffre2.Text = chiffre1h
                    c3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            c3.chiffre1.Text = chiffre2b
                            c3.chiffre2.Text = chiffre1h
                        Else
                            c3.chiffre1.Text = chiffre1h
                            c3.chiffre2.Text = chiffre2b
                        End If
                        c3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                c3.chiffre1.Text = chiffre2b
                                c3.chiffre2.Text = chiffre1h
                            Else
                                c3.chiffre1.Text = chiffre1h
                                c3.chiffre2.Text = chiffre2b
                            End If
                            c3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    c3.chiffre1.Text = chiffre2b
                                    c3.chiffre2.Text = chiffre1h
                                Else
                                    c3.chiffre1.Text = chiffre1h
                                    c3.chiffre2.Text = chiffre2b
                                End If
                                c3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                c3.chiffre3.Text = chiffre3d
                                c3.chiffre4.Text = chiffre1g
                            Else
                                c3.chiffre3.Text = chiffre1g
                                c3.chiffre4.Text = chiffre3d
                            End If
                            c3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    c3.chiffre3.Text = chiffre3d
                                    c3.chiffre4.Text = chiffre1g
                                Else
                                    c3.chiffre3.Text = chiffre1g
                                    c3.chiffre4.Text = chiffre3d
                                End If
                                c3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        c3.chiffre3.Text = chiffre3d
                                        c3.chiffre4.Text = chiffre1g
                                    Else
                                        c3.chiffre3.Text = chiffre1g
                                        c3.chiffre4.Text = chiffre3d
                                    End If
                                    c3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Here trh3 marks the right neighbour rather than a piece above, so the third row
                ' shows the chiffre4g pair.
                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4g
                        c3.chiffre6.Text = chiffre1d
                        c3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                c3.chiffre5.Text = chiffre4g
                                c3.chiffre6.Text = chiffre1d
                            Else
                                c3.chiffre5.Text = chiffre1d
                                c3.chiffre6.Text = chiffre4g
                            End If
                            c3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    c3.chiffre5.Text = chiffre4g
                                    c3.chiffre6.Text = chiffre1d
                                Else
                                    c3.chiffre5.Text = chiffre1d
                                    c3.chiffre6.Text = chiffre4g
                                End If
                                c3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        c3.chiffre5.Text = chiffre4g
                                        c3.chiffre6.Text = chiffre1d
                                    Else
                                        c3.chiffre5.Text = chiffre1d
                                        c3.chiffre6.Text = chiffre4g
                                    End If
                                    c3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unfilled rows, the total box and the multiplier labels follow the same rules as
                ' the other modes, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No mode attached the piece, for example because no candidate was in snap range or the
        ' drop was too close to socle1. The piece goes back to triangle40_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_6.Top = triangle40_1.Top
            triangle40_6.Left = triangle40_1.Left
        End If


        ' compteurtriangle grows only on accepted drops, because every rejection left the sub
        ' earlier. The new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
