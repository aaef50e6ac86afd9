' Handles the mouse release of the triangle5_5 tile on Panel1. It tries to snap the tile beside a
' tile already placed, checks colour codes on the touching edges, and on success opens a
' calculseul form with up to three operations built from the tile's fixed numbers and its
' neighbours' numbers. Placement is tried in three orientations in order: anchor to the left,
' anchor to the right, anchor below. Each later orientation runs only if the earlier ones snapped
' nothing. Every lookup goes through shared fields: a name is put into couleur1 or chiffre,
' couleur_triangle or chiffrage is called, and couleur, chiffred, chiffreg or chiffreh is read
' back. The trg, trd and trh flags record which edges matched, and they decide which calculseul
' rows are filled and which show "/".
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle5_5. e.button follows the ActiveX convention, where
    ''' 1 is the left button and 2 the right. Any value other than 2 goes on to placement, but only
    ''' 1 clears _mouseDown.
    ''' </summary>
    Private Sub triangle5_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_5.MouseUpEvent
        ' The right button hides this tile and shows triangle5_6 in front. The placement logic below
        ' does not run for triangle5_5.
        If e.button = 2 Then
            triangle5_5.Visible = False
            triangle5_6.Visible = True
            triangle5_6.BringToFront()
            ' Leaving here skips the resets below, so every flag and number field keeps its value
            ' from the previous release.
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is cleared only for the left button. A release with some other button
            ' (neither 1 nor 2) still runs the placement below and leaves _mouseDown unchanged.
            _mouseDown = False
        End If

        ' These nine flags are shared fields, so they are zeroed on every release. Otherwise a
        ' match from an earlier drop would open a calculseul form or fill rows for this one. trg1,
        ' trg2 and trg3 mark which orientation snapped the tile; the trd and trh flags mark which
        ' extra edges matched in that orientation.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' triangle5_5's own three numbers are fixed on every release. chiffre1g is paired with a
        ' value read through a "d" name, chiffre1d with one read through a "g" name, and chiffre1b
        ' with one read through an "h" name, as the calculseul rows below show.
        chiffre1g = 6
        chiffre1d = 7
        chiffre1b = 8

        ' First orientation. It scans every name triangleA_B with A from 1 to 61 and B in 2, 4 and
        ' 6, looking for a disabled tile beside which triangle5_5 was dropped. Names with odd
        ' suffixes are never used as anchors here.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' Example: a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Each built name is compared against every control in Panel1, so a name with no
                ' matching control simply finds nothing. Controls outside Panel1 are never seen.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, because a tile is disabled once it has
                        ' been snapped. They must also have a Top more than one tile height
                        ' (triangle1_1.Height) above socle1.Top, so lower tiles are never used as
                        ' anchors in this scan.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, up to 12 characters. So "triangle12_4" gives couleur1 =
                            ' "coul12_4d". couleur_triangle takes no arguments: it works from
                            ' couleur1, and the answer is read from couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()
                            ' The drop counts as adjacent when triangle5_5 is within 10 pixels,
                            ' vertically and horizontally, of the spot 30 pixels right of ctrl.
                            ' Example: ctrl at Left 100, Top 200 and the tile at Left 135, Top 195
                            ' give 135 - 130 = 5 and 195 - 200 = -5, both in range, so the tile
                            ' snaps to Left 130, Top 200.
                            If (triangle5_5.Top - ctrl.Top <= 10 And triangle5_5.Top - ctrl.Top >= -10) And (triangle5_5.Left - (ctrl.Left + 30) <= 10 And triangle5_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 3 and 4 from the "d" name accept this edge.
                                ' Any other code from a tile inside the snap range rejects the
                                ' whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage also works through shared fields. chiffre names
                                    ' the value to look up, and chiffred is read back after the
                                    ' call and kept as the row 1 partner of chiffre1g.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is snapped exactly onto the offset spot, because
                                    ' the edge and overlap scans that follow compare positions
                                    ' with exact equality and no tolerance.
                                    triangle5_5.Top = ctrl.Top
                                    triangle5_5.Left = ctrl.Left + 30
                                    ' Disabling marks triangle5_5 as placed, which is the same
                                    ' test the scans use to pick anchors. The scan does not stop
                                    ' here: a later control that is also in range is tested as
                                    ' well, and if it is accepted it overwrites chiffre2d and the
                                    ' position.
                                    triangle5_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A nearby tile with the wrong colour sends triangle5_5 back
                                    ' to triangle5_2's position and ends the handler. No other
                                    ' orientation is tried, and the counter is not increased.
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, this looks for a disabled tile exactly 30 pixels to its right at
        ' the same Top. Unlike the first scan, it applies no height limit against socle1.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' The colour is read through the "g" name here, so "triangle7_2"
                                ' is looked up as "coul7_2g".
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                If triangle5_5.Left + 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 accept this edge. A rejection also re-enables
                                    ' triangle5_5, undoing the Enabled = False set when it
                                    ' snapped, so it can be dragged again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre3g becomes the partner of chiffre1d in the second
                                        ' calculseul row. trd1 = 1 makes the code below fill that
                                        ' row instead of marking it "/".
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        triangle5_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Lower edge: a disabled tile whose Top is exactly 53 pixels below triangle5_5's Top at
        ' the same Left, read through the "h" name.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                If triangle5_5.Top + 53 = ctrl3.Top And triangle5_5.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 accept the lower edge. Any other code returns
                                    ' the tile, re-enables it and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        ' chiffre4h is the partner of chiffre1b in the third
                                        ' calculseul row. trh1 = 1 makes that row appear.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        triangle5_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap check, run after the edge checks. If any disabled tile with an odd suffix (1, 3
        ' or 5) sits at exactly the same Top and Left as triangle5_5, the drop is undone.
        ' triangle5_5 has an odd suffix itself and is disabled once snapped, so the name test
        ' excludes it. Otherwise it would always match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_5" Then
                                triangle5_5.Enabled = True
                                triangle5_5.Top = triangle5_2.Top
                                triangle5_5.Left = triangle5_2.Left
                                triangle5_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul form is created for each accepted drop. Show returns at once, so
            ' the labels and fields are filled after the form is already visible. Nothing here
            ' waits for the form to close.
            Dim calculseul1 As New calculseul
            calculseul1.Show()


            ' Row 1 pairs the anchor's value chiffre2d with chiffre1g. For "+", chiffre2d always
            ' comes first.
            If operation = 1 Then
                calculseul1.chiffre1.Text = CStr(chiffre2d)
                calculseul1.chiffre2.Text = CStr(chiffre1g)
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-", the larger number goes first, so the shown difference is never
                ' negative. Example: chiffre2d = 3 and chiffre1g = 6 show as 6 - 3. Equal values
                ' take the Else branch, which gives the same text either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = CStr(chiffre2d)
                    calculseul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul1.chiffre1.Text = CStr(chiffre1g)
                    calculseul1.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For "x", the order is random. Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3),
                ' and Int gives 1 or 2 with equal chance. Randomize reseeds from the system timer
                ' before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = CStr(chiffre2d)
                    calculseul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul1.chiffre1.Text = CStr(chiffre1g)
                    calculseul1.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For ":", the larger number also goes first. Example: chiffre1g = 6 and chiffre2d
                ' = 2 display as 6 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = CStr(chiffre2d)
                    calculseul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calculseul1.chiffre1.Text = CStr(chiffre1g)
                    calculseul1.chiffre2.Text = CStr(chiffre2d)
                End If
                calculseul1.signe1.Text = ":"

            End If
            ' Row 2 is filled only if the right-hand edge matched. It uses chiffre3g against
            ' chiffre1d, with the same ordering rule for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = CStr(chiffre3g)
                    calculseul1.chiffre4.Text = CStr(chiffre1d)
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = CStr(chiffre3g)
                        calculseul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre3.Text = CStr(chiffre1d)
                        calculseul1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = CStr(chiffre3g)
                        calculseul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre3.Text = CStr(chiffre1d)
                        calculseul1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = CStr(chiffre3g)
                        calculseul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre3.Text = CStr(chiffre1d)
                        calculseul1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calculseul1.signe2.Text = ":"

                End If
            End If
            ' Row 3 is filled only if the lower edge matched. It uses chiffre4h against chiffre1b,
            ' again with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = CStr(chiffre4h)
                    calculseul1.chiffre6.Text = CStr(chiffre1b)
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = CStr(chiffre4h)
                        calculseul1.chiffre6.Text = CStr(chiffre1b)

                    Else
                        calculseul1.chiffre5.Text = CStr(chiffre1b)
                        calculseul1.chiffre6.Text = CStr(chiffre4h)

                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = CStr(chiffre4h)
                        calculseul1.chiffre6.Text = CStr(chiffre1b)

                    Else
                        calculseul1.chiffre5.Text = CStr(chiffre1b)
                        calculseul1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = CStr(chiffre4h)
                        calculseul1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calculseul1.chiffre5.Text = CStr(chiffre1b)
                        calculseul1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calculseul1.signe3.Text = ":"

                End If
            End If
            ' Rows whose edge did not match show "/" in both number labels and in the answer box.
            ' The answer box is disabled, so input is taken only for rows built from real
            ' neighbours.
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
            ' The total box is blanked and disabled only when both extra rows are missing. If
            ' either row is present, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets a multiplier label built from
            ' nombrechiffre; for example, nombrechiffre = 3 gives "3 x". m3 to m6 are set only for
            ' rows that exist, and the others keep whatever calculseul gave them.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = CStr(nombrechiffre) + " x"
                calculseul1.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = CStr(nombrechiffre) + " x"
                    calculseul1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = CStr(nombrechiffre) + " x"
                    calculseul1.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If

        ' Second orientation, tried only when the first snapped nothing. Here the anchor is to the
        ' right, so the target spot is 30 pixels left of the anchor, and the colour is read
        ' through the "g" name with codes 1 and 4 accepted.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and the tile at Left
                                ' 178, Top 104 give 178 - 170 = 8 and 104 - 100 = 4, both in
                                ' range, so the tile snaps to Left 170, Top 100.
                                If (triangle5_5.Top - ctrl.Top <= 10 And triangle5_5.Top - ctrl.Top >= -10) And (triangle5_5.Left - (ctrl.Left - 30) <= 10 And triangle5_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre2g becomes the row 1 partner of chiffre1d in this
                                        ' orientation.
                                        chiffre2g = chiffreg
                                        triangle5_5.Top = ctrl.Top
                                        triangle5_5.Left = ctrl.Left - 30
                                        triangle5_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this orientation, and this
                                        ' handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Second edge for this orientation: a disabled tile exactly 30 pixels to the left of
            ' triangle5_5 at the same Top. It is read through the "d" name and accepted for codes
            ' 3 and 4, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle5_5.Left - 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Lower edge, with the same rule as in the first orientation: exactly 53 pixels below
            ' at the same Left, codes 2 and 4, value into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle5_5.Top + 53 = ctrl3.Top And triangle5_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Same overlap check as in the first orientation. It also runs when nothing snapped
            ' here; then triangle5_5 is still enabled at its drop position, and the exact-position
            ' test applies there.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_5" Then
                                    triangle5_5.Enabled = True
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    triangle5_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Rows mirror the first orientation. Row 1 pairs chiffre2g with chiffre1d, and row 2
            ' pairs chiffre3d with chiffre1g. Row 3 stays chiffre4h against chiffre1b, and the
            ' ordering rule for each operation is unchanged.
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()


                If operation = 1 Then
                    calculseul1.chiffre1.Text = CStr(chiffre2g)
                    calculseul1.chiffre2.Text = CStr(chiffre1d)
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = CStr(chiffre2g)
                        calculseul1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre1.Text = CStr(chiffre1d)
                        calculseul1.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = CStr(chiffre2g)
                        calculseul1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre1.Text = CStr(chiffre1d)
                        calculseul1.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = CStr(chiffre2g)
                        calculseul1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calculseul1.chiffre1.Text = CStr(chiffre1d)
                        calculseul1.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calculseul1.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = CStr(chiffre3d)
                        calculseul1.chiffre4.Text = CStr(chiffre1g)
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = CStr(chiffre3d)
                            calculseul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul1.chiffre3.Text = CStr(chiffre1g)
                            calculseul1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = CStr(chiffre3d)
                            calculseul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul1.chiffre3.Text = CStr(chiffre1g)
                            calculseul1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = CStr(chiffre3d)
                            calculseul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul1.chiffre3.Text = CStr(chiffre1g)
                            calculseul1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul1.signe2.Text = ":"

                    End If
                End If
                ' Row 3 uses the same pairing as in the first orientation, shown only when trh2 is
                ' 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = CStr(chiffre4h)
                        calculseul1.chiffre6.Text = CStr(chiffre1b)
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = CStr(chiffre4h)
                            calculseul1.chiffre6.Text = CStr(chiffre1b)

                        Else
                            calculseul1.chiffre5.Text = CStr(chiffre1b)
                            calculseul1.chiffre6.Text = CStr(chiffre4h)

                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = CStr(chiffre4h)
                            calculseul1.chiffre6.Text = CStr(chiffre1b)

                        Else
                            calculseul1.chiffre5.Text = CStr(chiffre1b)
                            calculseul1.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = CStr(chiffre4h)
                            calculseul1.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calculseul1.chiffre5.Text = CStr(chiffre1b)
                            calculseul1.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calculseul1.signe3.Text = ":"

                    End If
                End If
                ' Placeholders and disabled boxes, keyed on trd2 and trh2 in the same way as the
                ' first orientation.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = CStr(nombrechiffre) + " x"
                    calculseul1.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = CStr(nombrechiffre) + " x"
                        calculseul1.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = CStr(nombrechiffre) + " x"
                        calculseul1.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If


        ' Third orientation, tried only when neither side snapped. The anchor lies below
        ' triangle5_5; it is read through its "h" name, and codes 2 and 4 are accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' Adding 53 to the vertical gap makes the test pass when the tile
                                ' is within 10 pixels of the spot 53 pixels above the anchor.
                                ' Example: an anchor at Top 300, Left 80 and the tile at Top 250,
                                ' Left 85 give 250 - 300 + 53 = 3 and 85 - 80 = 5, so the tile
                                ' snaps to Top 247, Left 80.
                                If (triangle5_5.Top - ctrl.Top + 53 <= 10 And triangle5_5.Top - ctrl.Top + 53 >= -10) And (triangle5_5.Left - (ctrl.Left) <= 10 And triangle5_5.Left - (ctrl.Left) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        ' chiffre2h becomes the row 1 partner of chiffre1b in this
                                        ' orientation.
                                        chiffre2h = chiffreh
                                        triangle5_5.Top = ctrl.Top - 53
                                        triangle5_5.Left = ctrl.Left
                                        triangle5_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side edge for this orientation: a disabled tile exactly 30 pixels to the left at the
            ' same Top. It is read through "d" and accepted for codes 3 and 4, and its value goes
            ' to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle5_5.Left - 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Other side edge: a disabled tile exactly 30 pixels to the right. It is read through
            ' "g" and accepted for codes 1 and 4, and its value goes to chiffre3g. It sets the
            ' same trd3 flag as the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle5_5.Left + 30 = ctrl3.Left And triangle5_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the other orientations. It undoes the drop when a disabled
            ' odd-suffix tile shares triangle5_5's exact position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_5" Then
                                    triangle5_5.Enabled = True
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    triangle5_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs chiffre2h with chiffre1b, and row 2 uses chiffre3d against chiffre1g.
            ' The ordering rule for each operation is the same as in the other orientations.
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()


                If operation = 1 Then
                    calculseul1.chiffre1.Text = CStr(chiffre2h)
                    calculseul1.chiffre2.Text = CStr(chiffre1b)
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = CStr(chiffre2h)
                        calculseul1.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calculseul1.chiffre1.Text = CStr(chiffre1b)
                        calculseul1.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = CStr(chiffre2h)
                        calculseul1.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calculseul1.chiffre1.Text = CStr(chiffre1b)
                        calculseul1.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul1.chiffre1.Text = CStr(chiffre2h)
                        calculseul1.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calculseul1.chiffre1.Text = CStr(chiffre1b)
                        calculseul1.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calculseul1.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = CStr(chiffre3d)
                        calculseul1.chiffre4.Text = CStr(chiffre1g)
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = CStr(chiffre3d)
                            calculseul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul1.chiffre3.Text = CStr(chiffre1g)
                            calculseul1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = CStr(chiffre3d)
                            calculseul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul1.chiffre3.Text = CStr(chiffre1g)
                            calculseul1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = CStr(chiffre3d)
                            calculseul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calculseul1.chiffre3.Text = CStr(chiffre1g)
                            calculseul1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calculseul1.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = CStr(chiffre4h)
                        calculseul1.chiffre6.Text = CStr(chiffre1b)
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = CStr(chiffre4h)
                            calculseul1.chiffre6.Text = CStr(chiffre1b)

                        Else
                            calculseul1.chiffre5.Text = CStr(chiffre1b)
                            calculseul1.chiffre6.Text = CStr(chiffre4h)

                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = CStr(chiffre4h)
                            calculseul1.chiffre6.Text = CStr(chiffre1b)

                        Else
                            calculseul1.chiffre5.Text = CStr(chiffre1b)
                            calculseul1.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = CStr(chiffre4h)
                            calculseul1.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calculseul1.chiffre5.Text = CStr(chiffre1b)
                            calculseul1.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calculseul1.signe3.Text = ":"

                    End If
                End If
                ' Placeholders and disabled boxes, keyed on trd3 and trh3, as in the other
                ' orientations.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = CStr(nombrechiffre) + " x"
                    calculseul1.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = CStr(nombrechiffre) + " x"
                        calculseul1.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = CStr(nombrechiffre) + " x"
                        calculseul1.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' No orientation snapped, so the tile returns to triangle5_2's position. This also covers
        ' a drop far from every anchor, where no rejection branch ran and the tile is still
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_5.Top = triangle5_2.Top
            triangle5_5.Left = triangle5_2.Left
        End If
        ' Only accepted placements are counted: compteurtriangle goes up by one, and compteur
        ' shows the new total. Every rejection returns before this point, so rejected drops never
        ' change the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = CStr(compteurtriangle)
        End If

    End Sub


End Class
