' Handles a mouse release on the triangle36_1 tile of the seul form. It tries to snap the dropped
' tile into a slot beside or above a tile that is already placed, and checks that the touching
' edges have accepted colour codes. If the drop is accepted, it opens a calculseul window filled
' with the sums to solve. There are three placement attempts, tried in order, and each runs only
' if the earlier ones found no anchor: 30 pixels right of an anchor, 30 pixels left of one, then
' 53 pixels above one. Every attempt finds tiles by name in Panel1.Controls and treats a disabled
' tile as placed. It passes names to couleur_triangle and chiffrage through couleur1 and chiffre,
' then reads couleur and chiffred, chiffreg or chiffreh after the call.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Only e.button is read from the event. A value of 1 clears _mouseDown, and any value other
    ''' than 2 goes on to the full placement check below.
    ''' </summary>
    Private Sub triangle36_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_1.MouseUpEvent
        ' A right-button release swaps this tile for triangle36_2. The handler leaves here, so the
        ' placement checks below do not run for triangle36_1.
        If e.button = 2 Then
            triangle36_1.Visible = False
            triangle36_2.Visible = True
            triangle36_2.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            _mouseDown = False
        End If

'######################################Verif Disposition###################################################################################

            trg1 = 0
            ' All nine tr flags are cleared on every release so nothing from an earlier drop
            ' carries over. The g flags record which placement attempt succeeded, and the d and h
            ' flags record which extra neighbour was found.
            trd1 = 0
            trh1 = 0
            trg2 = 0
            trd2 = 0
            trh2 = 0
            trg3 = 0
            trd3 = 0
            trh3 = 0
            ' These are triangle36_1's own numbers for its three edges. Each sum pairs one of them
            ' with the number read from a neighbour's touching edge, for example chiffre1g with
            ' the anchor's chiffre2d in the first attempt.
            chiffre1g = 3
            chiffre1d = 6
            chiffre1b = 6
            ' Each candidate name is built from triangle1_2 up to triangle61_6, using only the
            ' suffixes 2, 4 and 6. Every control in Panel1 is then walked to find that name, so a
            ' name with no control is simply skipped.
            For a = 1 To 61
            For b = 2 To 6 Step 2
            triangle = "triangle" + CStr(a) + "_" + CStr(b)
            For Each ctrl In Panel1.Controls
            If ctrl.Name = triangle Then
            ' Only a disabled tile counts as an anchor, because this handler disables a tile once
            ' it is snapped. The Top test also ignores low tiles: if socle1.Top were 500 and
            ' triangle1_1.Height 53, any tile with Top 447 or more would be skipped.
            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
            ' Mid from position 9 drops the eight letters of triangle, so triangle12_4 gives
            ' coul12_4d. couleur1 must be set before couleur_triangle runs, because couleur is
            ' tested right after the call.
            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
            couleur_triangle()
            ' The drop is accepted within 10 pixels each way of the slot 30 pixels right of the
            ' anchor. With the anchor at Top 100, Left 200, a release at Top 106, Left 224 passes,
            ' since 106-100 is 6 and 224-230 is -6.
            If ((triangle36_1.Top - ctrl.Top <= 10 And triangle36_1.Top - ctrl.Top >= -10) And ((triangle36_1.Left - (ctrl.Left + 30) <= 10 And triangle36_1.Left - (ctrl.Left + 30) >= -10))) Then
            ' The anchor's d edge accepts only codes 1 and 4. Any other code rejects the whole
            ' drop at once, even if a later anchor in the scan would have matched.
            If (couleur = 1 Or couleur = 4) Then
            ' chiffre gets the same name as couleur1, and the number is taken from chiffred
            ' straight after chiffrage returns.
            chiffre = "coul" + Mid(triangle, 9, 12) + "d"
            chiffrage()
            chiffre2d = chiffred
            ' The tile is moved to the exact slot (Top 100, Left 230 in the example above). The
            ' neighbour checks that follow compare positions with plain equality and no tolerance.
            triangle36_1.Top = ctrl.Top
            triangle36_1.Left = (ctrl.Left + 30)
            ' Disabling marks the tile as placed, so it can act as an anchor for later drops. It
            ' is also why the occupancy scan further down must exclude triangle36_1 by name.
            triangle36_1.Enabled = False
            trg1 = 1
            Else
            ' The tile goes back to triangle36_2's position and the handler ends, so no form is
            ' opened and the counter is not raised.
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next

            ' Once an anchor is found, a placed tile exactly 30 pixels right of the snapped tile
            ' is looked for. Its g edge is matched against this tile's d edge.
            If trg1 = 1 Then
            For c = 1 To 61
            For d = 2 To 6 Step 2
            triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
            For Each ctrl2 In Panel1.Controls
            If ctrl2.Name = triangle2 Then
            If ctrl2.Enabled = False Then
            couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
            couleur_triangle()
            ' Example: with triangle36_1 snapped to Top 100, Left 230, only a placed tile at Top
            ' 100, Left 260 matches.
            If (triangle36_1.Left + 30) = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
            ' The g edge accepts codes 3 and 4. A match stores the neighbour's number in
            ' chiffre3g.
            If couleur = 3 Or couleur = 4 Then
            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
            chiffrage()
            chiffre3g = chiffreg
            trd1 = 1
            Else
            ' On a mismatch the tile is also enabled again, because it was disabled when it
            ' snapped and would otherwise stay marked as placed.
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next
            End If

            ' The last neighbour checked is one directly below. Its Top must be exactly 53 more
            ' than the snapped tile's Top and its Left must be equal. Its h edge accepts codes 2
            ' and 4 and feeds chiffre4h.
            If trg1 = 1 Then
            For f = 1 To 61
            For g = 2 To 6 Step 2
            triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
            For Each ctrl3 In Panel1.Controls
            If ctrl3.Name = triangle3 Then
            If ctrl3.Enabled = False Then
            couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
            couleur_triangle()
            If (triangle36_1.Top + 53) = ctrl3.Top And triangle36_1.Left = ctrl3.Left Then
            If couleur = 2 Or couleur = 4 Then
            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
            chiffrage()
            chiffre4h = chiffreh
            trh1 = 1
            Else
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next
            End If

            ' The occupancy scan covers the odd suffixes 1, 3 and 5 and rejects the drop if a
            ' placed tile already sits on the exact same spot. It runs even when no anchor was
            ' found. The name test stops triangle36_1, which is odd-suffixed and disabled after
            ' snapping, from matching itself.
            For h = 1 To 61
            For i = 1 To 5 Step 2
            triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
            For Each ctrl4 In Panel1.Controls
            If ctrl4.Name = triangle4 Then
            If ctrl4.Enabled = False Then
            If (triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1") Then
            triangle36_1.Enabled = True
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            Next
            Next
            Next

            ' Each accepted drop creates and shows a new calculseul window. Timer2 is started and
            ' valide.Text set to 1 before the window's fields are filled.
            If trg1 = 1 Then
            Dim calculsguche As New calculseul
            calculsguche.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign used in all three rows. A value outside 1 to 4 leaves the
            ' operand and sign fields as the new window set them.
            If operation = 1 Then
            calculsguche.chiffre1.Text = chiffre2d
            calculsguche.chiffre2.Text = chiffre1g
            calculsguche.signe1.Text = "+"
                ElseIf operation = 2 Then
            ' For subtraction the larger number is written first: with chiffre2d 2 and chiffre1g 3
            ' the row reads 3 - 2.
            If chiffre2d > chiffre1g Then
            calculsguche.chiffre1.Text = chiffre2d
            calculsguche.chiffre2.Text = chiffre1g
            Else
            calculsguche.chiffre1.Text = chiffre1g
            calculsguche.chiffre2.Text = chiffre2d
            End If
            calculsguche.signe1.Text = "-"
                ElseIf operation = 3 Then
            Randomize()
            ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1 or
            ' 2 with roughly equal odds. The two factors are therefore shown in a random order.
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
            calculsguche.chiffre1.Text = chiffre2d
            calculsguche.chiffre2.Text = chiffre1g
                Else
            calculsguche.chiffre1.Text = chiffre1g
            calculsguche.chiffre2.Text = chiffre2d
            End If

            calculsguche.signe1.Text = "x"
            ElseIf operation = 4 Then
            ' Division also puts the larger number first, in the same way as subtraction.
            If chiffre2d > chiffre1g Then
            calculsguche.chiffre1.Text = chiffre2d
            calculsguche.chiffre2.Text = chiffre1g
            Else
            calculsguche.chiffre1.Text = chiffre1g
            calculsguche.chiffre2.Text = chiffre2d
            End If
            calculsguche.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this tile's chiffre1d.
            If trd1 = 1 Then
            If operation = 1 Then
            calculsguche.chiffre3.Text = chiffre3g
            calculsguche.chiffre4.Text = chiffre1d
            calculsguche.signe2.Text = "+"
                ElseIf operation = 2 Then
            If chiffre3g > chiffre1d Then
            calculsguche.chiffre3.Text = chiffre3g
            calculsguche.chiffre4.Text = chiffre1d
            Else
            calculsguche.chiffre3.Text = chiffre1d
            calculsguche.chiffre4.Text = chiffre3g
            End If
            calculsguche.signe2.Text = "-"
                ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
            calculsguche.chiffre3.Text = chiffre3g
            calculsguche.chiffre4.Text = chiffre1d

                Else
            calculsguche.chiffre3.Text = chiffre1d
            calculsguche.chiffre4.Text = chiffre3g
            End If

            calculsguche.signe2.Text = "x"
            ElseIf operation = 4 Then
            If chiffre3g > chiffre1d Then
            calculsguche.chiffre3.Text = chiffre3g
            calculsguche.chiffre4.Text = chiffre1d
            Else
            calculsguche.chiffre3.Text = chiffre1d
            calculsguche.chiffre4.Text = chiffre3g
            End If
            calculsguche.signe2.Text = ":"
            End If
            End If
            ' Row 3 is filled only when a tile below was found. It pairs its chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
            If operation = 1 Then
            calculsguche.chiffre5.Text = chiffre4h
            calculsguche.chiffre6.Text = chiffre1b
            calculsguche.signe3.Text = "+"
                ElseIf operation = 2 Then
            If chiffre4h > chiffre1b Then
            calculsguche.chiffre5.Text = chiffre4h
            calculsguche.chiffre6.Text = chiffre1b
            Else
            calculsguche.chiffre5.Text = chiffre1b
            calculsguche.chiffre6.Text = chiffre4h
            End If
            calculsguche.signe3.Text = "-"
                ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
            calculsguche.chiffre5.Text = chiffre4h
            calculsguche.chiffre6.Text = chiffre1b
            Else

            calculsguche.chiffre5.Text = chiffre1b
            calculsguche.chiffre6.Text = chiffre4h
            End If

            calculsguche.signe3.Text = "x"
            ElseIf operation = 4 Then
            If chiffre4h > chiffre1b Then
            calculsguche.chiffre5.Text = chiffre4h
            calculsguche.chiffre6.Text = chiffre1b
            Else
            calculsguche.chiffre5.Text = chiffre1b
            calculsguche.chiffre6.Text = chiffre4h
            End If
            calculsguche.signe3.Text = ":"
            End If
            End If
            ' A row with no neighbour shows slashes and its answer box is disabled. When both
            ' extra rows are empty the total box is disabled too, leaving only row 1 to answer.
            If trd1 = 0 Then
            calculsguche.chiffre3.Text = "/"
            calculsguche.chiffre4.Text = "/"
            calculsguche.resultat2.Text = "/"
            calculsguche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
            calculsguche.chiffre5.Text = "/"
            calculsguche.chiffre6.Text = "/"
            calculsguche.resultat3.Text = "/"
            calculsguche.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
            calculsguche.total.Text = "/"
            calculsguche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operands get the nombrechiffre prefix.
            ' m1 and m2 are always set because row 1 is always filled.
            If chiffremultiple = 1 Then
            calculsguche.m1.Text = nombrechiffre & " x"
            calculsguche.m2.Text = nombrechiffre & " x"
            If trd1 = 1 Then
            calculsguche.m3.Text = nombrechiffre & " x"
            calculsguche.m4.Text = nombrechiffre & " x"
            End If
            If trh1 = 1 Then
            calculsguche.m5.Text = nombrechiffre & " x"
            calculsguche.m6.Text = nombrechiffre & " x"
            End If
            End If
            End If

'#############################################triangle calculs gauches###########################################################################################################

            If trg1 = 0 Then
            ' The left-side attempt runs only when the right-side one found no anchor. It mirrors
            ' the first block, using the slot 30 pixels left of the anchor and testing the
            ' anchor's g edge for codes 3 or 4.
            For a = 1 To 61
            For b = 2 To 6 Step 2
            triangle = "triangle" + CStr(a) + "_" + CStr(b)
            For Each ctrl In Panel1.Controls
            If ctrl.Name = triangle Then
            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
            couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
            couleur_triangle()

            ' Example: an anchor at Top 100, Left 200 gives the slot Left 170. A release at Top
            ' 95, Left 178 passes, because the differences are 5 and 8.
            If (triangle36_1.Top - ctrl.Top <= 10 And triangle36_1.Top - ctrl.Top >= -10) And (triangle36_1.Left - (ctrl.Left - 30) <= 10 And triangle36_1.Left - (ctrl.Left - 30) >= -10) Then
            If couleur = 3 Or couleur = 4 Then
            chiffre = "coul" + Mid(triangle, 9, 12) + "g"
            chiffrage()
            chiffre2g = chiffreg
            triangle36_1.Top = ctrl.Top
            triangle36_1.Left = (ctrl.Left - 30)

            triangle36_1.Enabled = False
            trg2 = 1
            ' gauche is set to 1 only here, when the left-side attempt places the tile.
            gauche = 1
            Else
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next
            ' With the tile left of the anchor, the extra side neighbour sits exactly 30 pixels to
            ' its left. It is checked on its d edge for codes 1 or 4 and stored in chiffre3d.
            If trg2 = 1 Then
            For c = 1 To 61
            For d = 2 To 6 Step 2
            triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
            For Each ctrl2 In Panel1.Controls
            If ctrl2.Name = triangle2 Then
            If ctrl2.Enabled = False Then
            couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
            couleur_triangle()
            If (triangle36_1.Left - 30) = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
            If couleur = 1 Or couleur = 4 Then
            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
            chiffrage()
            chiffre3d = chiffred
            trd2 = 1
            Else
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next
            End If

            ' The tile below is checked as in the first attempt and also writes chiffre4h.
            If trg2 = 1 Then
            For f = 1 To 61
            For g = 2 To 6 Step 2
            triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
            For Each ctrl3 In Panel1.Controls
            If ctrl3.Name = triangle3 Then
            If ctrl3.Enabled = False Then
            couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
            couleur_triangle()
            If (triangle36_1.Top + 53) = ctrl3.Top And triangle36_1.Left = ctrl3.Left Then
            If couleur = 2 Or couleur = 4 Then
            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
            chiffrage()
            chiffre4h = chiffreh
            trh2 = 1
            Else
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next
            End If

            ' The same occupancy test as before runs against the tile's position after this
            ' attempt.
            For h = 1 To 61
            For i = 1 To 5 Step 2
            triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
            For Each ctrl4 In Panel1.Controls
            If ctrl4.Name = triangle4 Then
            If ctrl4.Enabled = False Then
            If (triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1") Then
            triangle36_1.Enabled = True
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            Next
            Next
            Next

            ' This window pairs the anchor's chiffre2g with chiffre1d in row 1 and the left
            ' neighbour's chiffre3d with chiffre1g in row 2. Operand order and blanking follow the
            ' same rules as the first window.
            If trg2 = 1 Then
            Dim calculsddroit As New calculseul
            calculsddroit.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            If operation = 1 Then
            calculsddroit.chiffre1.Text = chiffre2g
            calculsddroit.chiffre2.Text = chiffre1d
            calculsddroit.signe1.Text = "+"
                ElseIf operation = 2 Then
            If chiffre2g > chiffre1d Then
            calculsddroit.chiffre1.Text = chiffre2g
            calculsddroit.chiffre2.Text = chiffre1d
            Else
            calculsddroit.chiffre1.Text = chiffre1d
            calculsddroit.chiffre2.Text = chiffre2g
            End If
            calculsddroit.signe1.Text = "-"
                ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
            calculsddroit.chiffre1.Text = chiffre2g
            calculsddroit.chiffre2.Text = chiffre1d
                Else
            calculsddroit.chiffre1.Text = chiffre1d
            calculsddroit.chiffre2.Text = chiffre2g
            End If

            calculsddroit.signe1.Text = "x"
            ElseIf operation = 4 Then
            If chiffre2g > chiffre1d Then
            calculsddroit.chiffre1.Text = chiffre2g
            calculsddroit.chiffre2.Text = chiffre1d
            Else
            calculsddroit.chiffre1.Text = chiffre1d
            calculsddroit.chiffre2.Text = chiffre2g
            End If
            calculsddroit.signe1.Text = ":"
            End If

            If trd2 = 1 Then
            If operation = 1 Then
            calculsddroit.chiffre3.Text = chiffre3d
            calculsddroit.chiffre4.Text = chiffre1g
            calculsddroit.signe2.Text = "+"
                ElseIf operation = 2 Then
            If chiffre3d > chiffre1g Then
            calculsddroit.chiffre3.Text = chiffre3d
            calculsddroit.chiffre4.Text = chiffre1g
            Else
            calculsddroit.chiffre3.Text = chiffre1g
            calculsddroit.chiffre4.Text = chiffre3d
            End If
            calculsddroit.signe2.Text = "-"
                ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
            calculsddroit.chiffre3.Text = chiffre3d
            calculsddroit.chiffre4.Text = chiffre1g
                Else
            calculsddroit.chiffre3.Text = chiffre1g
            calculsddroit.chiffre4.Text = chiffre3d
            End If

            calculsddroit.signe2.Text = "x"
            ElseIf operation = 4 Then
            If chiffre3d > chiffre1g Then
            calculsddroit.chiffre3.Text = chiffre3d
            calculsddroit.chiffre4.Text = chiffre1g
            Else
            calculsddroit.chiffre3.Text = chiffre1g
            calculsddroit.chiffre4.Text = chiffre3d
            End If
            calculsddroit.signe2.Text = ":"
            End If
            End If
            If trh2 = 1 Then
            If operation = 1 Then
            calculsddroit.chiffre5.Text = chiffre4h
            calculsddroit.chiffre6.Text = chiffre1b
            calculsddroit.signe3.Text = "+"
                ElseIf operation = 2 Then
            If chiffre4h > chiffre1b Then
            calculsddroit.chiffre5.Text = chiffre4h
            calculsddroit.chiffre6.Text = chiffre1b
            Else
            calculsddroit.chiffre5.Text = chiffre1b
            calculsddroit.chiffre6.Text = chiffre4h
            End If
            calculsddroit.signe3.Text = "-"
                ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
            calculsddroit.chiffre5.Text = chiffre4h
            calculsddroit.chiffre6.Text = chiffre1b
            Else

            calculsddroit.chiffre5.Text = chiffre1b
            calculsddroit.chiffre6.Text = chiffre4h
            End If

            calculsddroit.signe3.Text = "x"
            ElseIf operation = 4 Then
            If chiffre4h > chiffre1b Then
            calculsddroit.chiffre5.Text = chiffre4h
            calculsddroit.chiffre6.Text = chiffre1b
            Else
            calculsddroit.chiffre5.Text = chiffre1b
            calculsddroit.chiffre6.Text = chiffre4h
            End If
            calculsddroit.signe3.Text = ":"
            End If
            End If
            If trd2 = 0 Then
            calculsddroit.chiffre3.Text = "/"
            calculsddroit.chiffre4.Text = "/"
            calculsddroit.resultat2.Text = "/"
            calculsddroit.resultat2.Enabled = False
            End If
            If trh2 = 0 Then
            calculsddroit.chiffre5.Text = "/"
            calculsddroit.chiffre6.Text = "/"
            calculsddroit.resultat3.Text = "/"
            calculsddroit.resultat3.Enabled = False
            End If
            If trd2 = 0 And trh2 = 0 Then
            calculsddroit.total.Text = "/"
            calculsddroit.total.Enabled = False
            End If
            If chiffremultiple = 1 Then
            calculsddroit.m1.Text = nombrechiffre & " x"
            calculsddroit.m2.Text = nombrechiffre & " x"
            If trd2 = 1 Then
            calculsddroit.m3.Text = nombrechiffre & " x"
            calculsddroit.m4.Text = nombrechiffre & " x"
            End If
            If trh2 = 1 Then
            calculsddroit.m5.Text = nombrechiffre & " x"
            calculsddroit.m6.Text = nombrechiffre & " x"
            End If
            End If
            End If
            End If

'###################################################triangle calculs bas#####################################################################################################################

            If trg1 = 0 And trg2 = 0 Then
            ' The last attempt runs only when neither side attempt found an anchor. It places the
            ' tile 53 pixels above an anchor and tests the anchor's h edge for codes 2 or 4.
            For a = 1 To 61
            For b = 2 To 6 Step 2
            triangle = "triangle" + CStr(a) + "_" + CStr(b)
            For Each ctrl In Panel1.Controls
            If ctrl.Name = triangle Then
            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
            couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
            couleur_triangle()
            ' Adding 53 makes this a tolerance test around the slot above. For an anchor at Top
            ' 200, Left 150, the slot is Top 147. A release at Top 150, Left 155 passes, since
            ' 150-200+53 is 3 and 155-150 is 5.
            If (triangle36_1.Top - ctrl.Top + 53 <= 10 And triangle36_1.Top - ctrl.Top + 53 >= -10) And (triangle36_1.Left - ctrl.Left <= 10 And triangle36_1.Left - ctrl.Left >= -10) Then
            If couleur = 2 Or couleur = 4 Then
            chiffre = "coul" + Mid(triangle, 9, 12) + "h"
            chiffrage()
            chiffre2h = chiffreh
            triangle36_1.Top = (ctrl.Top - 53)
            triangle36_1.Left = ctrl.Left
            triangle36_1.Enabled = False
            trg3 = 1
            Else
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next

            ' Both side neighbours are checked next. The left one is tested on its d edge into
            ' chiffre3d and the right one on its g edge into chiffre3g, and either match sets
            ' trd3.
            If trg3 = 1 Then
            For c = 1 To 61
            For d = 2 To 6 Step 2
            triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
            For Each ctrl2 In Panel1.Controls
            If ctrl2.Name = triangle2 Then
            If ctrl2.Enabled = False Then
            couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
            couleur_triangle()
            If (triangle36_1.Left - 30) = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
            If couleur = 1 Or couleur = 4 Then
            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
            chiffrage()
            chiffre3d = chiffred
            trd3 = 1
            Else
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next
            End If

            If trg3 = 1 Then
            For f = 1 To 61
            For g = 2 To 6 Step 2
            triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
            For Each ctrl3 In Panel1.Controls
            If ctrl3.Name = triangle3 Then
            If ctrl3.Enabled = False Then
            couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
            couleur_triangle()
            ' The right neighbour must sit exactly 30 pixels to the right at the same Top.
            If (triangle36_1.Left + 30) = ctrl3.Left And triangle36_1.Top = ctrl3.Top Then
            If couleur = 3 Or couleur = 4 Then
            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
            chiffrage()
            chiffre3g = chiffreg
            trd3 = 1
            Else
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            End If
            Next
            Next
            Next
            End If

            ' Occupancy is checked again against the tile's position after this attempt.
            For h = 1 To 61
            For i = 1 To 5 Step 2
            triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
            For Each ctrl4 In Panel1.Controls
            If ctrl4.Name = triangle4 Then
            If ctrl4.Enabled = False Then
            If (triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1") Then
            triangle36_1.Enabled = True
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
            triangle36_1.Enabled = True
            Exit Sub
            End If
            End If
            End If
            Next
            Next
            Next

            ' Row 1 of this window pairs the anchor's chiffre2h with chiffre1b. Row 2 is built
            ' from chiffre3d and chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then
            Dim calculsbas As New calculseul
            calculsbas.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            If operation = 1 Then
                calculsbas.chiffre1.Text = chiffre2h
                calculsbas.chiffre2.Text = chiffre1b
                calculsbas.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2h > chiffre1b Then
                    calculsbas.chiffre1.Text = chiffre2h
                    calculsbas.chiffre2.Text = chiffre1b
                Else
                    calculsbas.chiffre1.Text = chiffre1b
                    calculsbas.chiffre2.Text = chiffre2h
                End If
                calculsbas.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculsbas.chiffre1.Text = chiffre2h
                    calculsbas.chiffre2.Text = chiffre1b
                Else
                    calculsbas.chiffre1.Text = chiffre1b
                    calculsbas.chiffre2.Text = chiffre2h
                End If

                calculsbas.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2h > chiffre1b Then
                    calculsbas.chiffre1.Text = chiffre2h
                    calculsbas.chiffre2.Text = chiffre1b
                Else
                    calculsbas.chiffre1.Text = chiffre1b
                    calculsbas.chiffre2.Text = chiffre2h
                End If
                calculsbas.signe1.Text = ":"
            End If
            If trd3 = 1 Then
                If operation = 1 Then
                    calculsbas.chiffre3.Text = chiffre3d
                    calculsbas.chiffre4.Text = chiffre1g
                    calculsbas.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        calculsbas.chiffre3.Text = chiffre3d
                        calculsbas.chiffre4.Text = chiffre1g
                    Else
                        calculsbas.chiffre3.Text = chiffre1g
                        calculsbas.chiffre4.Text = chiffre3d
                    End If
                    calculsbas.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculsbas.chiffre3.Text = chiffre3d
                        calculsbas.chiffre4.Text = chiffre1g
                    Else
                        calculsbas.chiffre3.Text = chiffre1g
                        calculsbas.chiffre4.Text = chiffre3d
                    End If

                    calculsbas.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        calculsbas.chiffre3.Text = chiffre3d
                        calculsbas.chiffre4.Text = chiffre1g
                    Else
                        calculsbas.chiffre3.Text = chiffre1g
                        calculsbas.chiffre4.Text = chiffre3d
                    End If
                    calculsbas.signe2.Text = ":"
                End If
            End If
            If trh3 = 1 Then
            If operation = 1 Then
            calculsbas.chiffre5.Text = chiffre4h
            calculsbas.chiffre6.Text = chiffre1b
            calculsbas.signe3.Text = "+"
                ElseIf operation = 2 Then
            If chiffre4h > chiffre1b Then
            calculsbas.chiffre5.Text = chiffre4h
            calculsbas.chiffre6.Text = chiffre1b
            Else
            calculsbas.chiffre5.Text = chiffre1b
            calculsbas.chiffre6.Text = chiffre4h
            End If
            calculsbas.signe3.Text = "-"
                ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
            calculsbas.chiffre5.Text = chiffre4h
            calculsbas.chiffre6.Text = chiffre1b
            Else

            calculsbas.chiffre5.Text = chiffre1b
            calculsbas.chiffre6.Text = chiffre4h
            End If

            calculsbas.signe3.Text = "x"
            ElseIf operation = 4 Then
            If chiffre4h > chiffre1b Then
            calculsbas.chiffre5.Text = chiffre4h
            calculsbas.chiffre6.Text = chiffre1b
            Else
            calculsbas.chiffre5.Text = chiffre1b
            calculsbas.chiffre6.Text = chiffre4h
            End If
            calculsbas.signe3.Text = ":"
            End If
            End If
            If trd3 = 0 Then
            calculsbas.chiffre3.Text = "/"
            calculsbas.chiffre4.Text = "/"
            calculsbas.resultat2.Text = "/"
            calculsbas.resultat2.Enabled = False
            End If
            If trh3 = 0 Then
                calculsbas.chiffre5.Text = "/"
                calculsbas.chiffre6.Text = "/"
                calculsbas.resultat3.Text = "/"
                calculsbas.resultat3.Enabled = False
            End If
            If trd3 = 0 And trh3 = 0 Then
                calculsbas.total.Text = "/"
                calculsbas.total.Enabled = False
            End If
            If chiffremultiple = 1 Then
                calculsbas.m1.Text = nombrechiffre & " x"
                calculsbas.m2.Text = nombrechiffre & " x"
                If trd3 = 1 Then
                    calculsbas.m3.Text = nombrechiffre & " x"
                    calculsbas.m4.Text = nombrechiffre & " x"
                End If
                If trh3 = 1 Then
                    calculsbas.m5.Text = nombrechiffre & " x"
                    calculsbas.m6.Text = nombrechiffre & " x"
                End If
            End If
            End If
            End If

            ' The counter rises by one for each accepted drop, whichever attempt placed the tile,
            ' and compteur shows the new value.
            If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
                compteurtriangle = compteurtriangle + 1
                compteur.Text = compteurtriangle
            End If

            ' When no attempt found an anchor, the tile is returned to triangle36_2's position.
            ' Nothing was disabled during this release, so no Enabled reset is needed.
            If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
                triangle36_1.Top = triangle36_2.Top
                triangle36_1.Left = triangle36_2.Left

            End If

        End Sub


    End Class
