' Handles the mouse release of the puzzle piece triangle35_3 on Panel1: a right release swaps it
' for triangle35_4, and any other release tries to snap it beside an already placed, disabled
' piece. Three placements are tried in a fixed order: to the right of an anchor, then to its left,
' then above it. Each one checks edge colour codes through couleur_triangle and reads edge numbers
' through chiffrage, both driven by shared fields. A colour mismatch or an overlap sends the piece
' back to triangle35_2's position. A successful snap opens a new calculseul window with one
' operand pair per touching edge, using the shared operation mode, and increments the placement
' counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs as one long pass that reads and writes many fields declared outside this method: the
    ''' tr* flags, couleur1 and couleur, chiffre, and the chiffre* operands. Every early Exit Sub
    ''' leaves the piece at triangle35_2's position and skips both the calculation window and the
    ''' counter update at the end.
    ''' </summary>
    Private Sub triangle35_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_3.MouseUpEvent
        ' There is one window variable per placement branch: calcul2 for a snap to the right of an
        ' anchor, calcul5 for a snap to its left, calcul6 for a snap above it. At most one is
        ' created per release, because the left branch runs only when trg1 is 0 and the above
        ' branch only when trg1 and trg2 are both 0.
        Dim calcul2 As calculseul

        Dim calcul5 As calculseul

        Dim calcul6 As calculseul

        ' A right release hides this piece and shows triangle35_4 wherever that control already
        ' is; no position is copied. The placement logic below does not run for this release on the
        ' now hidden triangle35_3.
        If (e.button = 2) Then
            triangle35_3.Visible = False
            triangle35_4.Visible = True
            triangle35_4.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears the drag flag. A release with another non-right button leaves
        ' _mouseDown as it was but still goes through the whole placement logic below.
        If (e.button = 1) Then
            _mouseDown = False
        End If

        ' These nine flags are not declared here, so they are cleared on every release; otherwise
        ' a success from an earlier drop would wrongly enable later rows or skip branches. The
        ' digit names the branch (1 right, 2 left, 3 above); trg marks the anchor that was snapped
        ' to, trd and trh the extra neighbours found afterwards.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed numbers on this piece's own edges, always used as the piece's side of
        ' each operand pair. chiffre1g is paired with the neighbour touching its left side,
        ' chiffre1d with the one on its right, and chiffre1b with the one found 53 pixels below
        ' it.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1b = 3


        ' retrouver le triangle dont je dois placer son résultat


        For a = 1 To 61


            ' Only even-suffixed names (_2, _4, _6) are candidate anchors here, so triangle35_3
            ' itself can never match. For each of the 61 x 3 candidate names, the whole Panel1
            ' control list is scanned again.
            For b = 2 To 6 Step 2


                triangle = "triangle" + a.ToString + "_" + b.ToString


                ' The name test is an exact string match. If more than one anchor qualifies, each
                ' later anchor is tested against the position the piece was just snapped to, not
                ' against the drop position.
                For Each ctrl In Panel1.Controls

                    If (ctrl.Name = triangle) Then

                        ' An anchor must already be placed (disabled) and lie higher than socle1's
                        ' top by at least one piece height, taken from triangle1_1.Height.
                        ' Disabled pieces lower than that line are not used as anchors.
                        If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d"; the length of 12 only
                            ' caps the suffix. couleur1 is set before couleur_triangle is called,
                            ' and couleur is tested right after the call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            couleur_triangle()

                            ' This is the snap window: the piece's top must be within 10 pixels of
                            ' the anchor's top, and its left within 10 pixels of anchor.Left + 30.
                            ' Example: an anchor at Left 200, Top 100 and a drop at (236, 95) give
                            ' dx = 236 - 230 = 6 and dy = -5, so the piece snaps to (230, 100).
                            If (triangle35_3.Top - ctrl.Top <= 10 And triangle35_3.Top - ctrl.Top >= -10 And triangle35_3.Left - (ctrl.Left + 30) <= 10 And triangle35_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' On the anchor's d edge, codes 2 and 4 are accepted. Code 4 is
                                ' accepted on every edge tested in this method; any other code
                                ' rejects the drop.
                                If (couleur = 2 Or couleur = 4) Then

                                    ' chiffre is set to the same code string before chiffrage is
                                    ' called, and chiffred is read right after it. The anchor's
                                    ' number becomes chiffre2d, the first operand of row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The piece is placed exactly because the neighbour passes
                                    ' below compare positions with "=", not with a tolerance.
                                    ' Enabled = False is the same test this method uses to
                                    ' recognise placed pieces.
                                    triangle35_3.Top = ctrl.Top
                                    triangle35_3.Left = ctrl.Left + 30
                                    triangle35_3.Enabled = False

                                    trg1 = 1
                                Else
                                    ' On a wrong colour the piece goes back to triangle35_2's
                                    ' position and nothing else runs: there is no window, the
                                    ' counter is unchanged and the later checks are skipped.
                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' This pass runs only after a right-side snap. It looks for a placed piece exactly 30
        ' pixels further right, whose g edge now touches this piece's right side.
        If trg1 = 1 Then

            For c = 1 To 61


                For d = 2 To 6 Step 2


                    triangle2 = "triangle" + c.ToString + "_" + d.ToString


                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then

                            If (ctrl2.Enabled = False) Then

                                ' Only the g code of each candidate is read here. Unlike the
                                ' anchor search, no height limit against socle1 is applied.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' Equality is exact. A piece snapped to (230, 100) matches a
                                ' neighbour at (260, 100), but one at (261, 100) is ignored.
                                If (triangle35_3.Left + 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top) Then

                                    If (couleur = 1 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A mismatch after the snap sends the piece back and
                                        ' re-enables it, undoing the Enabled = False set when it
                                        ' snapped. No window opens and compteurtriangle is
                                        ' untouched.
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        triangle35_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If


        ' This pass looks for a placed piece at the same Left and exactly 53 pixels lower, tested
        ' on its h edge with codes 3 or 4. A match stores its number in chiffre4h and enables row
        ' 3.
        If trg1 = 1 Then


            For f = 1 To 61


                For g = 2 To 6 Step 2


                    triangle3 = "triangle" + f.ToString + "_" + g.ToString


                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then

                            If (ctrl3.Enabled = False) Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                couleur_triangle()

                                ' Example: a piece at (230, 100) matches a neighbour at (230, 153)
                                ' only; any other offset is ignored.
                                If (triangle35_3.Top + 53 = ctrl3.Top And triangle35_3.Left = ctrl3.Left) Then

                                    If (couleur = 3 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        triangle35_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check runs over odd-suffixed names (_1, _3, _5), which include triangle35_3
        ' itself, hence the name exclusion. It runs even when nothing snapped, so a piece resting
        ' exactly on a placed odd-suffixed piece is sent back and re-enabled.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If (triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3") Then

                                triangle35_3.Enabled = True

                                triangle35_3.Top = triangle35_2.Top
                                triangle35_3.Left = triangle35_2.Left

                                triangle35_3.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next

        ' This builds the window for a snap to the right of an anchor. Row 1 always pairs the
        ' anchor's chiffre2d with this piece's chiffre1g, and operation chooses the sign.
        If (trg1 = 1) Then

            calcul2 = New calculseul
            calcul2.Show()

            ' Operation 1 to 4 maps to "+", "-", "x" and ":". With any other value, the row-1
            ' fields keep whatever calculseul starts with.
            If (operation = 1) Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' The operand that compares greater goes first, so 4 and 9 are shown as 9 - 4.
                ' With equal values the Else branch runs, which gives the same text either way.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If

                calcul2.signe1.Text = "-"
            ElseIf (operation = 3) Then


                ' Randomize reseeds the generator. Rnd returns a value in [0, 1), so Int(2 * Rnd()
                ' + 1) is always 1 or 2, and the factor order is swapped about half the time.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g

                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If


                calcul2.signe1.Text = "x"



            ElseIf (operation = 4) Then

                ' Division uses the same larger-first order as subtraction, so the dividend is
                ' never the smaller of the two numbers.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If

                calcul2.signe1.Text = ":"


            End If

            ' Row 2 is filled only when the neighbour on the right was found; it pairs chiffre3g
            ' with this piece's chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If

                    calcul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d

                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If


                    calcul2.signe2.Text = "x"



                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If

                    calcul2.signe2.Text = ":"

                End If

            End If

            ' Row 3 is filled only when the neighbour below was found; it pairs chiffre4h with
            ' this piece's chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul2.chiffre5.Text = chiffre4h
                    calcul2.chiffre6.Text = chiffre1b
                    calcul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If

                    calcul2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b

                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If


                    calcul2.signe3.Text = "x"



                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                    Else
                        calcul2.chiffre5.Text = chiffre1b
                        calcul2.chiffre6.Text = chiffre4h
                    End If

                    calcul2.signe3.Text = ":"

                End If
            End If

            ' Rows without a neighbour show "/" in every field, and their result boxes are
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing. It stays usable as
            ' soon as row 2 or row 3 has a neighbour.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre followed
            ' by " x". Labels of rows filled with "/" are left unchanged.
            If chiffremultiple = 1 Then


                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then

                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If

        ' This left-side branch is tried only when no right-side snap happened. It mirrors the
        ' first branch, using the anchor's g edge and a target of anchor.Left - 30.
        If (trg1 = 0) Then

            ' retrouver le triangle dont je dois placer son résultat


            For a = 1 To 61


                For b = 2 To 6 Step 2


                    triangle = "triangle" + a.ToString + "_" + b.ToString


                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()

                                ' Example: an anchor at Left 300, Top 100 and a drop at (262, 108)
                                ' give 262 - 270 = -8 and 108 - 100 = 8, both within 10, so the
                                ' piece snaps to (270, 100).
                                If (triangle35_3.Top - ctrl.Top <= 10 And triangle35_3.Top - ctrl.Top >= -10 And triangle35_3.Left - (ctrl.Left - 30) <= 10 And triangle35_3.Left - (ctrl.Left - 30) >= -10) Then

                                    ' On the anchor's g edge, codes 1 and 4 are accepted. The
                                    ' anchor's number becomes chiffre2g, which is paired with
                                    ' chiffre1d in row 1.
                                    If (couleur = 1 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle35_3.Top = ctrl.Top
                                        triangle35_3.Left = ctrl.Left - 30
                                        triangle35_3.Enabled = False

                                        trg2 = 1

                                        ' gauche is set only here, when the piece snaps to the
                                        ' left of an anchor. This method never clears it.
                                        gauche = 1

                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After a left snap, this looks for a placed piece exactly 30 pixels further left,
            ' tested on its d edge with codes 2 or 4. A match fills chiffre3d and enables row 2.
            If (trg2 = 1) Then

                For c = 1 To 61


                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" + c.ToString + "_" + d.ToString


                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If (triangle35_3.Left - 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' After a left snap, this looks for a placed piece 53 pixels lower at the same Left,
            ' with the same rule as in the right-side branch.
            If (trg2 = 1) Then


                For f = 1 To 61


                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" + f.ToString + "_" + g.ToString


                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                    couleur_triangle()

                                    If (triangle35_3.Top + 53 = ctrl3.Top And triangle35_3.Left = ctrl3.Left) Then

                                        If (couleur = 3 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The overlap check is repeated because the left snap may have moved the piece onto a
            ' placed odd-suffixed piece. A hit sends it back and re-enables it before any window
            ' opens.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If (triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3") Then

                                    triangle35_3.Enabled = True

                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left

                                    triangle35_3.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next


        End If

        ' This builds the window for a snap to the left of an anchor. Row 1 pairs the anchor's
        ' chiffre2g with this piece's chiffre1d, using the same operator rules as the right-side
        ' window.
        If (trg2 = 1) Then

            calcul5 = New calculseul
            calcul5.Show()

            If (operation = 1) Then
                calcul5.chiffre1.Text = chiffre2g
                calcul5.chiffre2.Text = chiffre1d
                calcul5.signe1.Text = "+"
            ElseIf (operation = 2) Then
                If chiffre2g > chiffre1d Then
                    calcul5.chiffre1.Text = chiffre2g
                    calcul5.chiffre2.Text = chiffre1d
                Else
                    calcul5.chiffre1.Text = chiffre1d
                    calcul5.chiffre2.Text = chiffre2g
                End If

                calcul5.signe1.Text = "-"
            ElseIf (operation = 3) Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    calcul5.chiffre1.Text = chiffre2g
                    calcul5.chiffre2.Text = chiffre1d

                Else
                    calcul5.chiffre1.Text = chiffre1d
                    calcul5.chiffre2.Text = chiffre2g
                End If


                calcul5.signe1.Text = "x"

            ElseIf (operation = 4) Then

                If chiffre2g > chiffre1d Then
                    calcul5.chiffre1.Text = chiffre2g
                    calcul5.chiffre2.Text = chiffre1d
                Else
                    calcul5.chiffre1.Text = chiffre1d
                    calcul5.chiffre2.Text = chiffre2g
                End If

                calcul5.signe1.Text = ":"

            End If

            ' Row 2 pairs the left neighbour's chiffre3d with this piece's chiffre1g.
            If trd2 = 1 Then

                If operation = 1 Then
                    calcul5.chiffre3.Text = chiffre3d
                    calcul5.chiffre4.Text = chiffre1g
                    calcul5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        calcul5.chiffre3.Text = chiffre3d
                        calcul5.chiffre4.Text = chiffre1g
                    Else
                        calcul5.chiffre3.Text = chiffre1g
                        calcul5.chiffre4.Text = chiffre3d
                    End If

                    calcul5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calcul5.chiffre3.Text = chiffre3d
                        calcul5.chiffre4.Text = chiffre1g

                    Else
                        calcul5.chiffre3.Text = chiffre1g
                        calcul5.chiffre4.Text = chiffre3d
                    End If


                    calcul5.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3d > chiffre1g Then
                        calcul5.chiffre3.Text = chiffre3d
                        calcul5.chiffre4.Text = chiffre1g
                    Else
                        calcul5.chiffre3.Text = chiffre1g
                        calcul5.chiffre4.Text = chiffre3d
                    End If

                    calcul5.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the number read below, chiffre4h, with this piece's chiffre1b.
            If trh2 = 1 Then

                If operation = 1 Then
                    calcul5.chiffre5.Text = chiffre4h
                    calcul5.chiffre6.Text = chiffre1b
                    calcul5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                    Else
                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If

                    calcul5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b

                    Else
                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If


                    calcul5.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                    Else
                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If

                    calcul5.signe3.Text = ":"

                End If

            End If


            ' Missing rows are filled with "/" and disabled in the same way as in the right-side
            ' window.
            If trd2 = 0 Then
                calcul5.chiffre3.Text = "/"
                calcul5.chiffre4.Text = "/"
                calcul5.resultat2.Text = "/"
                calcul5.resultat2.Enabled = False
            End If

            If trh2 = 0 Then
                calcul5.chiffre5.Text = "/"
                calcul5.chiffre6.Text = "/"
                calcul5.resultat3.Text = "/"
                calcul5.resultat3.Enabled = False
            End If

            If trd2 = 0 And trh2 = 0 Then
                calcul5.total.Text = "/"
                calcul5.total.Enabled = False
            End If

            ' Multiplier labels are applied only to the rows that have a neighbour, as in the
            ' right-side window.
            If chiffremultiple = 1 Then

                calcul5.m1.Text = nombrechiffre & " x"
                calcul5.m2.Text = nombrechiffre & " x"

                If trd2 = 1 Then

                    calcul5.m3.Text = nombrechiffre & " x"
                    calcul5.m4.Text = nombrechiffre & " x"
                End If

                If trh2 = 1 Then

                    calcul5.m5.Text = nombrechiffre & " x"
                    calcul5.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If

        ' This branch is tried only when neither side snap happened. The anchor is matched on its
        ' h edge, and the piece is placed 53 pixels higher at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61


                For b = 2 To 6 Step 2


                    triangle = "triangle" + a.ToString + "_" + b.ToString


                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"

                                couleur_triangle()

                                ' Adding 53 shifts the comparison to the target top, ctrl.Top -
                                ' 53. Example: an anchor at Left 400, Top 200 and a drop at (405,
                                ' 150) give 150 - 200 + 53 = 3 and 405 - 400 = 5, so the piece
                                ' moves to (400, 147).
                                If (triangle35_3.Top - ctrl.Top + 53 <= 10 And triangle35_3.Top - ctrl.Top + 53 >= -10 And triangle35_3.Left - ctrl.Left <= 10 And triangle35_3.Left - ctrl.Left >= -10) Then

                                    ' On the anchor's h edge, codes 3 and 4 are accepted. The
                                    ' anchor's number becomes chiffre2h, which is paired with
                                    ' chiffre1b in row 1.
                                    If (couleur = 3 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle35_3.Top = ctrl.Top - 53
                                        triangle35_3.Left = ctrl.Left
                                        triangle35_3.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle35_3.Top = triangle35_2.Top
                                        triangle35_3.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap above, this looks for a placed piece exactly 30 pixels further left,
            ' tested on its d edge. A match stores chiffre3d and sets trd3.
            If (trg3 = 1) Then

                For c = 1 To 61


                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" + c.ToString + "_" + d.ToString


                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If (triangle35_3.Left - 30 = ctrl2.Left And triangle35_3.Top = ctrl2.Top) Then

                                        If (couleur = 2 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This looks for a placed piece exactly 30 pixels further right, tested on its g edge
            ' with codes 1 or 4. A match stores chiffre3g and sets trd3.
            If (trg3 = 1) Then

                For f = 1 To 61


                    For g = 2 To 6 Step 2


                        triangle3 = "triangle" + f.ToString + "_" + g.ToString


                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()

                                    If (triangle35_3.Left + 30 = ctrl3.Left And triangle35_3.Top = ctrl3.Top) Then

                                        If (couleur = 1 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle35_3.Top = triangle35_2.Top
                                            triangle35_3.Left = triangle35_2.Left
                                            triangle35_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' retrouver le triangle dont je dois placer son résultat


            For h = 1 To 61

                ' This is the same overlap rule over odd-suffixed names, applied to the position
                ' reached by the snap above.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If (triangle35_3.Top = ctrl4.Top And triangle35_3.Left = ctrl4.Left And ctrl4.Name <> "triangle35_3") Then

                                    triangle35_3.Enabled = True

                                    triangle35_3.Top = triangle35_2.Top
                                    triangle35_3.Left = triangle35_2.Left

                                    triangle35_3.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' This builds the window for a snap above an anchor. Row 1 pairs the anchor's
            ' chiffre2h with this piece's chiffre1b.
            If (trg3 = 1) Then

                calcul6 = New calculseul
                calcul6.Show()

                If (operation = 1) Then
                    calcul6.chiffre1.Text = chiffre2h
                    calcul6.chiffre2.Text = chiffre1b
                    calcul6.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre2h > chiffre1b Then
                        calcul6.chiffre1.Text = chiffre2h
                        calcul6.chiffre2.Text = chiffre1b
                    Else
                        calcul6.chiffre1.Text = chiffre1b
                        calcul6.chiffre2.Text = chiffre2h
                    End If

                    calcul6.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        calcul6.chiffre1.Text = chiffre2h
                        calcul6.chiffre2.Text = chiffre1b

                    Else
                        calcul6.chiffre1.Text = chiffre1b
                        calcul6.chiffre2.Text = chiffre2h
                    End If


                    calcul6.signe1.Text = "x"

                ElseIf (operation = 4) Then

                    If chiffre2h > chiffre1b Then
                        calcul6.chiffre1.Text = chiffre2h
                        calcul6.chiffre2.Text = chiffre1b
                    Else
                        calcul6.chiffre1.Text = chiffre1b
                        calcul6.chiffre2.Text = chiffre2h
                    End If

                    calcul6.signe1.Text = ":"

                End If

                ' When trd3 is set, row 2 is built from chiffre3d and this piece's chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul6.chiffre3.Text = chiffre3d
                        calcul6.chiffre4.Text = chiffre1g
                        calcul6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g
                        Else
                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If

                        calcul6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g

                        Else
                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If


                        calcul6.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g
                        Else
                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If

                        calcul6.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul6.chiffre5.Text = chiffre4h
                        calcul6.chiffre6.Text = chiffre1b
                        calcul6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul6.chiffre5.Text = chiffre4h
                            calcul6.chiffre6.Text = chiffre1b
                        Else
                            calcul6.chiffre5.Text = chiffre1b
                            calcul6.chiffre6.Text = chiffre4h
                        End If


                        calcul6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            calcul6.chiffre5.Text = chiffre4h
                            calcul6.chiffre6.Text = chiffre1b

                        Else
                            calcul6.chiffre5.Text = chiffre1b
                            calcul6.chiffre6.Text = chiffre4h
                        End If


                        calcul6.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul6.chiffre5.Text = chiffre4h
                            calcul6.chiffre6.Text = chiffre1b
                        Else
                            calcul6.chiffre5.Text = chiffre1b
                            calcul6.chiffre6.Text = chiffre4h
                        End If

                        calcul6.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour get "/" and disabled result boxes, as in the other two
                ' windows.
                If trd3 = 0 Then
                    calcul6.chiffre3.Text = "/"
                    calcul6.chiffre4.Text = "/"
                    calcul6.resultat2.Text = "/"
                    calcul6.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul6.chiffre5.Text = "/"
                    calcul6.chiffre6.Text = "/"
                    calcul6.resultat3.Text = "/"
                    calcul6.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul6.total.Text = "/"
                    calcul6.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calcul6.m1.Text = nombrechiffre & " x"
                    calcul6.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul6.m3.Text = nombrechiffre & " x"
                        calcul6.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then

                        calcul6.m5.Text = nombrechiffre & " x"
                        calcul6.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If

        ' A successful placement is counted once per release, whichever branch snapped. The
        ' running count is shown in compteur.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor was within reach, the piece returns to triangle35_2's position. Enabled
        ' is not touched, because no branch disabled the piece during this release.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            triangle35_3.Top = triangle35_2.Top
            triangle35_3.Left = triangle35_2.Left
        End If

    End Sub
End Class
