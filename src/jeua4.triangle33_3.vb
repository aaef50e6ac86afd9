' Handles the release of the draggable triangle33_3 piece on Panel1. It tries to snap the piece
' against a piece already placed, checks the colour of each touching side, and opens a calculseul
' window with one arithmetic pair per touching side. Three placements are tried in turn, with the
' anchor to the left, to the right, or 53 pixels below, and each later one runs only when every
' earlier one found no anchor. Each placement first scans for an anchor within 10 pixels, then for
' exact neighbours on the other sides, then for an overlap with another placed piece, and a colour
' mismatch or an overlap sends the piece back to triangle33_2's position. The colour and number of
' a side come from couleur_triangle and chiffrage, which get their key through couleur1 and
' chiffre, so each key must be set right before its call.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle33_3. The tr flags record what each placement
    ''' found: the trg flags for the anchor, and the trd and trh flags for the further sides checked
    ''' after it, with suffix 1, 2 or 3 for the placement. The final counter and the fallback read
    ''' all three anchor flags. Any early Exit Sub skips both the calculseul window and the counter.
    ''' </summary>
    Private Sub triangle33_3_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle33_3.MouseUpEvent
        ' There is one window variable per placement, and a window is created only when its anchor
        ' flag is 1. Placement two runs only when trg1 is 0, and placement three only when trg1
        ' and trg2 are both 0, so at most one window opens per release.
        Dim enfile As calculseul
        Dim enfile2 As calculseul
        Dim enfile3 As calculseul


        ' In the mouse event arguments, 2 is the right button and 1 the left. Right-click swaps in
        ' triangle33_4. The handler leaves here, so the snap logic below does not run for the now
        ' hidden triangle33_3.
        If e.button = 2 Then
            triangle33_3.Visible = False
            triangle33_4.Visible = True
            triangle33_4.BringToFront()
            Exit Sub

        End If

        ' _mouseDown is cleared only for button code 1. Any other code that is not 2 leaves it as
        ' it is and still goes through the snap logic below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' All nine flags are set to 0 on every release because they are not declared in this
        ' method. The checks below test them with = 1 and = 0, so values left from an earlier
        ' release would otherwise open windows or block placements.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The numbers on this piece's own three sides are fixed: 9 for g, 9 for d and 6 for b.
        ' Each is paired with the number read from the touching side of a neighbour. For example,
        ' an anchor on the left pairs its chiffre2d with chiffre1g.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 6

        ' Placement one puts the anchor to the left. The scan visits names triangle1_2 to
        ' triangle61_6 with an even suffix of 2, 4 or 6, which is 183 names, and for each name it
        ' walks every control on Panel1. A name with no matching control is simply skipped.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' These names, and the loop variables and ctrl, are not declared in this method.
                ' They keep their values between releases, but each is overwritten before it is
                ' read here.
                triangle = "triangle" + a.ToString + "_" + b.ToString

                ' The walk does not stop at the first hit. After a snap the loop goes on, and a
                ' later piece that also falls within the box is checked against the new, snapped
                ' position.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, since triangle33_3 itself is
                        ' disabled below once it snaps. The Top test further limits anchors to
                        ' pieces above socle1.Top minus the height of triangle1_1.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest. For example, triangle12_4 gives the key coul12_4d for the
                            ' anchor's d side; the length 12 exceeds any suffix, so the whole
                            ' suffix is kept.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' This is a tolerance box of plus or minus 10 pixels around the spot
                            ' 30 pixels right of the anchor. Example: an anchor at Left 100, Top
                            ' 200 with the piece dropped at Left 137, Top 195 gives 137 - 130 = 7
                            ' and 195 - 200 = -5. Both are in range, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle33_3.Top - ctrl.Top <= 10 And triangle33_3.Top - ctrl.Top >= -10 And triangle33_3.Left - (ctrl.Left + 30) <= 10 And triangle33_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Colour 4 is accepted by every side check in this method; here
                                ' the anchor's d side must be 2 or 4. A mismatch sends the piece
                                ' back to triangle33_2's position and leaves at once, so no window
                                ' opens and the counter does not move.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is handed the same key through chiffre, and the
                                    ' side's number is then read from chiffred and kept in
                                    ' chiffre2d for the window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact 30-pixel offset because the
                                    ' neighbour scans below compare positions for exact equality.
                                    ' Disabling marks the piece as placed, which is the same state
                                    ' the scans look for in other pieces.
                                    triangle33_3.Top = ctrl.Top
                                    triangle33_3.Left = ctrl.Left + 30
                                    triangle33_3.Enabled = False

                                    trg1 = 1

                                Else
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If
                Next

            Next

        Next



        ' This is the side neighbour for placement one: a placed piece whose Left is exactly 30
        ' pixels right of the snapped piece, at the same Top. Unlike the anchor scan, no height
        ' limit is applied here.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If triangle33_3.Left + 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then

                                    ' The neighbour's g side must be 1 or 4. On a mismatch the
                                    ' piece, already snapped and disabled, is enabled again and
                                    ' sent back, so it can be dragged again.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        triangle33_3.Enabled = True
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' This is the piece below for placement one: a placed piece exactly 53 pixels lower at the
        ' same Left, whose h side must be 3 or 4. For example, a piece snapped at Top 200 looks
        ' for one at Top 253.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle33_3.Top + 53 = ctrl3.Top And triangle33_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        triangle33_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If

        ' This overlap check rejects the drop when a placed piece with an odd suffix of 1, 3 or 5
        ' sits at exactly the same position. It runs whether or not an anchor was found.
        ' triangle33_3 has an odd suffix and is disabled after a snap, so the name test keeps it
        ' from matching itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                triangle33_3.Enabled = True
                                triangle33_3.Top = triangle33_2.Top
                                triangle33_3.Left = triangle33_2.Left
                                triangle33_3.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next
        Next

        ' A calculseul window opens only when the anchor was accepted and no check above left the
        ' method. Its first row always holds the anchor pair; rows two and three are filled only
        ' when their flags are 1.
        If trg1 = 1 Then

            enfile = New calculseul
            enfile.Show()

            ' operation picks the sign shown: 1 gives +, 2 gives -, 3 gives x and 4 gives :. For
            ' any other value no operands or sign are written. For 2 and 4 the larger number goes
            ' first. For example, chiffre2d 3 against chiffre1g 9 shows 9 - 3 or 9 : 3.
            If operation = 1 Then
                enfile.chiffre1.Text = chiffre2d
                enfile.chiffre2.Text = chiffre1g
                enfile.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    enfile.chiffre1.Text = chiffre2d
                    enfile.chiffre2.Text = chiffre1g
                Else
                    enfile.chiffre1.Text = chiffre1g
                    enfile.chiffre2.Text = chiffre2d
                End If

                enfile.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Int(2 * Rnd() + 1) is either 1 or 2. Rnd is at least 0 and below 1, so the sum
                ' lies in [1, 3). A 1 keeps the anchor's number first and a 2 swaps the order, so
                ' a product can appear either way round.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    enfile.chiffre1.Text = chiffre2d
                    enfile.chiffre2.Text = chiffre1g
                Else
                    enfile.chiffre1.Text = chiffre1g
                    enfile.chiffre2.Text = chiffre2d
                End If

                enfile.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    enfile.chiffre1.Text = chiffre2d
                    enfile.chiffre2.Text = chiffre1g
                Else
                    enfile.chiffre1.Text = chiffre1g
                    enfile.chiffre2.Text = chiffre2d
                End If

                enfile.signe1.Text = ":"

            End If

            ' Row two pairs the right neighbour's g number, chiffre3g, with this piece's d number,
            ' using the same sign and order rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then
                    enfile.chiffre3.Text = chiffre3g
                    enfile.chiffre4.Text = chiffre1d
                    enfile.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        enfile.chiffre3.Text = chiffre3g
                        enfile.chiffre4.Text = chiffre1d
                    Else
                        enfile.chiffre3.Text = chiffre1d
                        enfile.chiffre4.Text = chiffre3g
                    End If

                    enfile.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        enfile.chiffre3.Text = chiffre3g
                        enfile.chiffre4.Text = chiffre1d
                    Else
                        enfile.chiffre3.Text = chiffre1d
                        enfile.chiffre4.Text = chiffre3g
                    End If

                    enfile.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        enfile.chiffre3.Text = chiffre3g
                        enfile.chiffre4.Text = chiffre1d
                    Else
                        enfile.chiffre3.Text = chiffre1d
                        enfile.chiffre4.Text = chiffre3g
                    End If

                    enfile.signe2.Text = ":"

                End If

            End If

            ' Row three pairs the number of the piece below, chiffre4h, with this piece's b
            ' number, 6.
            If trh1 = 1 Then

                If operation = 1 Then
                    enfile.chiffre5.Text = chiffre4h
                    enfile.chiffre6.Text = chiffre1b
                    enfile.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        enfile.chiffre5.Text = chiffre4h
                        enfile.chiffre6.Text = chiffre1b
                    Else
                        enfile.chiffre5.Text = chiffre1b
                        enfile.chiffre6.Text = chiffre4h
                    End If

                    enfile.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        enfile.chiffre5.Text = chiffre4h
                        enfile.chiffre6.Text = chiffre1b
                    Else
                        enfile.chiffre5.Text = chiffre1b
                        enfile.chiffre6.Text = chiffre4h
                    End If

                    enfile.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        enfile.chiffre5.Text = chiffre4h
                        enfile.chiffre6.Text = chiffre1b
                    Else
                        enfile.chiffre5.Text = chiffre1b
                        enfile.chiffre6.Text = chiffre4h
                    End If

                    enfile.signe3.Text = ":"

                End If

            End If

            ' An empty row shows / in both operands and in the result, and its result field is
            ' disabled so nothing can be entered there.
            If trd1 = 0 Then
                enfile.chiffre3.Text = "/"
                enfile.chiffre4.Text = "/"
                enfile.resultat2.Text = "/"
                enfile.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                enfile.chiffre5.Text = "/"
                enfile.chiffre6.Text = "/"
                enfile.resultat3.Text = "/"
                enfile.resultat3.Enabled = False

            End If

            ' The total is disabled only when both extra rows are empty, that is, when the window
            ' holds just the anchor pair.
            If trd1 = 0 And trh1 = 0 Then
                enfile.total.Text = "/"
                enfile.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the operand labels of row one get nombrechiffre followed
            ' by " x". Rows two and three get them only when their flags are set, so empty rows
            ' keep their labels.
            If chiffremultiple = 1 Then
                enfile.m1.Text = nombrechiffre & " x"
                enfile.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    enfile.m3.Text = nombrechiffre & " x"
                    enfile.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    enfile.m5.Text = nombrechiffre & " x"
                    enfile.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Placement two runs only when placement one found no anchor. Here the anchor lies to the
        ' right: the piece is expected 30 pixels left of it, and the anchor's g side must be 1 or
        ' 4. gauche is set to 1 on a snap and is not reset by this method.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 100, Top 200 with a drop at Left 65,
                                ' Top 208 gives 65 - 70 = -5 and 208 - 200 = 8. Both are within
                                ' 10, so the piece snaps to Left 70, Top 200.
                                If triangle33_3.Top - ctrl.Top <= 10 And triangle33_3.Top - ctrl.Top >= -10 And triangle33_3.Left - (ctrl.Left - 30) <= 10 And triangle33_3.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_3.Top = ctrl.Top
                                        triangle33_3.Left = ctrl.Left - 30
                                        triangle33_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' This is the side neighbour for placement two: a placed piece exactly 30 pixels to
            ' the left at the same Top, whose d side must be 2 or 4. Its number is kept in
            ' chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle33_3.Left - 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' As in placement one, the snapped piece is enabled
                                            ' again before it goes back, so a rejected neighbour
                                            ' never leaves it stuck in place.
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The piece below for placement two follows the same rule as in placement one: exactly
            ' 53 pixels lower at the same Left, with an h side of 3 or 4.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle33_3.Top + 53 = ctrl3.Top And triangle33_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If


            ' This repeats the overlap check for placement two, against the position the piece may
            ' have just snapped to.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                    triangle33_3.Enabled = True
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    triangle33_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next


            ' Placement two's window mirrors the first with the sides swapped. The anchor's g
            ' number pairs with this piece's d number, and the left neighbour's d number pairs
            ' with this piece's g number.
            If trg2 = 1 Then

                enfile2 = New calculseul
                enfile2.Show()

                If operation = 1 Then
                    enfile2.chiffre1.Text = chiffre2g
                    enfile2.chiffre2.Text = chiffre1d
                    enfile2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        enfile2.chiffre1.Text = chiffre2g
                        enfile2.chiffre2.Text = chiffre1d
                    Else
                        enfile2.chiffre1.Text = chiffre1d
                        enfile2.chiffre2.Text = chiffre2g
                    End If

                    enfile2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' The same coin toss as in the first window decides the order of a product.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        enfile2.chiffre1.Text = chiffre2g
                        enfile2.chiffre2.Text = chiffre1d
                    Else
                        enfile2.chiffre1.Text = chiffre1d
                        enfile2.chiffre2.Text = chiffre2g
                    End If

                    enfile2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        enfile2.chiffre1.Text = chiffre2g
                        enfile2.chiffre2.Text = chiffre1d
                    Else
                        enfile2.chiffre1.Text = chiffre1d
                        enfile2.chiffre2.Text = chiffre2g
                    End If

                    enfile2.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        enfile2.chiffre3.Text = chiffre3d
                        enfile2.chiffre4.Text = chiffre1g
                        enfile2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            enfile2.chiffre3.Text = chiffre3d
                            enfile2.chiffre4.Text = chiffre1g
                        Else
                            enfile2.chiffre3.Text = chiffre1g
                            enfile2.chiffre4.Text = chiffre3d
                        End If

                        enfile2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            enfile2.chiffre3.Text = chiffre3d
                            enfile2.chiffre4.Text = chiffre1g
                        Else
                            enfile2.chiffre3.Text = chiffre1g
                            enfile2.chiffre4.Text = chiffre3d
                        End If

                        enfile2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            enfile2.chiffre3.Text = chiffre3d
                            enfile2.chiffre4.Text = chiffre1g
                        Else
                            enfile2.chiffre3.Text = chiffre1g
                            enfile2.chiffre4.Text = chiffre3d
                        End If

                        enfile2.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        enfile2.chiffre5.Text = chiffre4h
                        enfile2.chiffre6.Text = chiffre1b
                        enfile2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            enfile2.chiffre5.Text = chiffre4h
                            enfile2.chiffre6.Text = chiffre1b
                        Else
                            enfile2.chiffre5.Text = chiffre1b
                            enfile2.chiffre6.Text = chiffre4h
                        End If

                        enfile2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            enfile2.chiffre5.Text = chiffre4h
                            enfile2.chiffre6.Text = chiffre1b
                        Else
                            enfile2.chiffre5.Text = chiffre1b
                            enfile2.chiffre6.Text = chiffre4h
                        End If

                        enfile2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            enfile2.chiffre5.Text = chiffre4h
                            enfile2.chiffre6.Text = chiffre1b
                        Else
                            enfile2.chiffre5.Text = chiffre1b
                            enfile2.chiffre6.Text = chiffre4h
                        End If

                        enfile2.signe3.Text = ":"

                    End If

                End If

                ' Empty rows are handled as in the first window, so a drop with only an anchor
                ' shows a single active row.
                If trd2 = 0 Then
                    enfile2.chiffre3.Text = "/"
                    enfile2.chiffre4.Text = "/"
                    enfile2.resultat2.Text = "/"
                    enfile2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    enfile2.chiffre5.Text = "/"
                    enfile2.chiffre6.Text = "/"
                    enfile2.resultat3.Text = "/"
                    enfile2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    enfile2.total.Text = "/"
                    enfile2.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    enfile2.m1.Text = nombrechiffre & " x"
                    enfile2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        enfile2.m3.Text = nombrechiffre & " x"
                        enfile2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        enfile2.m5.Text = nombrechiffre & " x"
                        enfile2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' Placement three runs only when neither earlier placement found an anchor. The anchor
        ' lies below, so the piece is expected 53 pixels above it; the test adds 53 to Top minus
        ' the anchor's Top. The anchor's h side must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' Example: an anchor at Left 100, Top 300 with a drop at Left 104,
                                ' Top 250 gives 250 - 300 + 53 = 3 and 104 - 100 = 4. Both are in
                                ' range, so the piece snaps to Left 100, Top 247.
                                If triangle33_3.Top - ctrl.Top + 53 <= 10 And triangle33_3.Top - ctrl.Top + 53 >= -10 And triangle33_3.Left - ctrl.Left <= 10 And triangle33_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle33_3.Top = ctrl.Top - 53
                                        triangle33_3.Left = ctrl.Left
                                        triangle33_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_3.Top = triangle33_2.Top
                                        triangle33_3.Left = triangle33_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' This is the left neighbour for placement three: exactly 30 pixels to the left at the
            ' same Top, with a d side of 2 or 4. Its number is kept in chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle33_3.Left - 30 = ctrl2.Left And triangle33_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' This is the right neighbour for placement three: exactly 30 pixels to the right at
            ' the same Top, with a g side of 1 or 4. A mismatch rejects the drop like the other
            ' scans.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle33_3.Left + 30 = ctrl3.Left And triangle33_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle33_3.Top = triangle33_2.Top
                                            triangle33_3.Left = triangle33_2.Left
                                            triangle33_3.Enabled = True
                                            Exit Sub


                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' This repeats the overlap check for placement three, since the piece may have moved
            ' up to sit above its anchor.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_3.Top = ctrl4.Top And triangle33_3.Left = ctrl4.Left And ctrl4.Name <> "triangle33_3" Then
                                    triangle33_3.Enabled = True
                                    triangle33_3.Top = triangle33_2.Top
                                    triangle33_3.Left = triangle33_2.Left
                                    triangle33_3.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next


            ' Placement three's window puts the anchor's h number against this piece's b number in
            ' row one. In row two it puts the left neighbour's d number against this piece's g
            ' number.
            If trg3 = 1 Then

                enfile3 = New calculseul
                enfile3.Show()

                If operation = 1 Then
                    enfile3.chiffre1.Text = chiffre2h
                    enfile3.chiffre2.Text = chiffre1b
                    enfile3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        enfile3.chiffre1.Text = chiffre2h
                        enfile3.chiffre2.Text = chiffre1b
                    Else
                        enfile3.chiffre1.Text = chiffre1b
                        enfile3.chiffre2.Text = chiffre2h
                    End If

                    enfile3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        enfile3.chiffre1.Text = chiffre2h
                        enfile3.chiffre2.Text = chiffre1b
                    Else
                        enfile3.chiffre1.Text = chiffre1b
                        enfile3.chiffre2.Text = chiffre2h
                    End If

                    enfile3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        enfile3.chiffre1.Text = chiffre2h
                        enfile3.chiffre2.Text = chiffre1b
                    Else
                        enfile3.chiffre1.Text = chiffre1b
                        enfile3.chiffre2.Text = chiffre2h
                    End If

                    enfile3.signe1.Text = ":"

                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        enfile3.chiffre3.Text = chiffre3d
                        enfile3.chiffre4.Text = chiffre1g
                        enfile3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            enfile3.chiffre3.Text = chiffre3d
                            enfile3.chiffre4.Text = chiffre1g
                        Else
                            enfile3.chiffre3.Text = chiffre1g
                            enfile3.chiffre4.Text = chiffre3d
                        End If

                        enfile3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            enfile3.chiffre3.Text = chiffre3d
                            enfile3.chiffre4.Text = chiffre1g
                        Else
                            enfile3.chiffre3.Text = chiffre1g
                            enfile3.chiffre4.Text = chiffre3d
                        End If

                        enfile3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            enfile3.chiffre3.Text = chiffre3d
                            enfile3.chiffre4.Text = chiffre1g
                        Else
                            enfile3.chiffre3.Text = chiffre1g
                            enfile3.chiffre4.Text = chiffre3d
                        End If

                        enfile3.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        enfile3.chiffre5.Text = chiffre4h
                        enfile3.chiffre6.Text = chiffre1b
                        enfile3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            enfile3.chiffre5.Text = chiffre4h
                            enfile3.chiffre6.Text = chiffre1b
                        Else
                            enfile3.chiffre5.Text = chiffre1b
                            enfile3.chiffre6.Text = chiffre4h
                        End If

                        enfile3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            enfile3.chiffre5.Text = chiffre4h
                            enfile3.chiffre6.Text = chiffre1b
                        Else
                            enfile3.chiffre5.Text = chiffre1b
                            enfile3.chiffre6.Text = chiffre4h
                        End If

                        enfile3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            enfile3.chiffre5.Text = chiffre4h
                            enfile3.chiffre6.Text = chiffre1b
                        Else
                            enfile3.chiffre5.Text = chiffre1b
                            enfile3.chiffre6.Text = chiffre4h
                        End If

                        enfile3.signe3.Text = ":"

                    End If

                End If

                ' Empty rows are handled as in the other two windows.
                If trd3 = 0 Then
                    enfile3.chiffre3.Text = "/"
                    enfile3.chiffre4.Text = "/"
                    enfile3.resultat2.Text = "/"
                    enfile3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    enfile3.chiffre5.Text = "/"
                    enfile3.chiffre6.Text = "/"
                    enfile3.resultat3.Text = "/"
                    enfile3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    enfile3.total.Text = "/"
                    enfile3.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    enfile3.m1.Text = nombrechiffre & " x"
                    enfile3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        enfile3.m3.Text = nombrechiffre & " x"
                        enfile3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        enfile3.m5.Text = nombrechiffre & " x"
                        enfile3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' The counter rises by one per accepted placement. Since the three placements exclude each
        ' other, one release adds at most one. Reaching this line means no check above left early.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No placement found an anchor, so the piece goes back to triangle33_2's position. This
        ' handler did not disable it on this path, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_3.Top = triangle33_2.Top
            triangle33_3.Left = triangle33_2.Left

        End If

    End Sub

End Class
