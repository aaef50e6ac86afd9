' Handles the mouse release on the puzzle tile triangle10_3 in jeua4. A right click swaps it for
' triangle10_4; any other release tries to attach the tile to an already placed, disabled tile in
' Panel1. Three anchors are tried in turn: a placed tile on the left, then on the right, then
' below. Each is snapped within 10 pixels, and the other touching sides are then found by exact
' position. A side is accepted only when the couleur code read after couleur_triangle allows it,
' and its number comes through chiffrage into the shared chiffre fields. A placement opens a
' calculseul form with one operation row per touching side and raises the placement counter, while
' any rejection or overlap returns the tile to triangle10_2's position.
Imports AxTransPicture


Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path that places the tile leaves it disabled at an exact pixel offset from its
    ''' neighbours, and the follow-up searches rely on that offset. Every rejection copies
    ''' triangle10_2's Top and Left back onto the tile, and the Exit Sub that follows skips the form
    ''' and the counter.
    ''' </summary>
    Private Sub triangle10_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_3.MouseUpEvent


        ' The right button shows triangle10_4 in place of this tile. The rest of the handler does
        ' not run for the now hidden triangle10_3.
        If e.button = 2 Then
            triangle10_3.Visible = False
            triangle10_4.Visible = True
            triangle10_4.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. A release with a button other than 1 or 2
        ' still runs all of the placement logic below but leaves that field as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Per-release flags. trg1, trg2 and trg3 record which anchor search snapped the tile, and
        ' trd and trh record the extra sides that touch for that anchor. The end of the handler
        ' reads them to open the form, raise the counter or send the tile home, so values from an
        ' earlier release must be cleared first.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' Fixed numbers on this tile's g, d and b sides. Each one is paired with the number read
        ' from the neighbour side it touches. Example with operation 1 and a left neighbour whose
        ' d side gives 5: row one of the form shows 5 + 2.
        chiffre1g = 2 : chiffre1d = 3 : chiffre1b = 7
        ' First anchor search, a placed tile to the left. Names triangle{a}_{b} are built with a
        ' from 1 to 61 and b = 2, 4, 6, then matched against Panel1's controls by name. This
        ' tile's own suffix is odd, so the anchor is always an even-suffixed tile.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' For a = 5 and b = 4 this gives triangle5_4. Mid from position 9 drops the eight
                ' letters of "triangle", so the colour key below becomes coul5_4d.
                triangle = "triangle" + a.ToString + "_" + b.ToString

                ' The whole of Panel1.Controls is walked for each of the 183 built names, and only
                ' the control whose Name equals the built string is examined.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, and this handler itself disables
                        ' triangle10_3 when it snaps it. The anchor must also sit higher than
                        ' socle1.Top minus triangle1_1's height. The follow-up side searches below
                        ' drop that height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' The d key names the anchor's side that touches this tile's g side.
                            ' couleur_triangle is called with couleur1 set, and couleur is read
                            ' afterwards to decide whether that side accepts this tile.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()


                            ' Drop tolerance: the target spot is 30 pixels right of the anchor at
                            ' the same Top, and each axis may be off by up to 10 pixels either
                            ' way. Example: an anchor at Left 100, Top 200 targets Left 130, Top
                            ' 200. A drop at 137, 195 differs by 7 and -5 and is snapped, while a
                            ' drop at Left 142 differs by 12 and is not.
                            If triangle10_3.Top - ctrl.Top <= 10 And triangle10_3.Top - ctrl.Top >= -10 And triangle10_3.Left - (ctrl.Left + 30) <= 10 And triangle10_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Codes 1 and 4 accept on a d side. Any other code rejects the
                                ' drop at once rather than going on to try another anchor.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre is set to the same key before chiffrage is called,
                                    ' and the chiffred value read afterwards becomes chiffre2d for
                                    ' row one of the form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the follow-up
                                    ' searches compare positions with equality, not with the
                                    ' 10-pixel tolerance. The loops keep running after the snap,
                                    ' and later candidates are compared against the new position.
                                    triangle10_3.Top = ctrl.Top : triangle10_3.Left = ctrl.Left + 30
                                    ' Disabled marks the tile as placed for the checks this
                                    ' handler makes. It is also why the overlap check further down
                                    ' has to skip triangle10_3 by name.
                                    triangle10_3.Enabled = False
                                    trg1 = 1


                                Else

                                    ' A wrong colour sends the tile back to triangle10_2's
                                    ' position and stops. No flag has been set yet, so nothing is
                                    ' counted.
                                    triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                    Exit Sub

                                End If
                            End If


                        End If
                    End If
                Next
            Next

        Next

        ' Second side for the left anchor: a placed tile exactly 30 pixels right of this tile at
        ' the same Top. Its g side faces this tile's d side, which carries chiffre1d.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key names the neighbour side facing this tile's d side. No
                                ' height limit applies here, unlike the anchor search.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()


                                ' Exact equality works only because the first search snapped the
                                ' tile to the anchor's offset. Example: anchor at Left 100 puts
                                ' this tile at 130, so the neighbour must be at Left exactly 160.
                                If triangle10_3.Left + 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                    ' A g side accepts codes 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        ' The neighbour's number goes to chiffre3g, and trd1
                                        ' enables row two of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' The snap already disabled the tile, so a rejection here
                                        ' also re-enables it. Otherwise it would stay marked as
                                        ' placed at its home position.
                                        triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                        triangle10_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next
                Next

            Next

        End If


        ' Third side for the left anchor: a placed tile exactly 53 pixels lower at the same Left.
        ' Its h side pairs with this tile's bottom number chiffre1b, and codes 3 and 4 accept.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()


                                ' 53 pixels is the vertical step these searches use between a tile
                                ' and the one under or over it, the same offset the third anchor
                                ' search snaps to.
                                If triangle10_3.Top + 53 = ctrl3.Top And triangle10_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        ' The bottom neighbour's number goes to chiffre4h, and
                                        ' trh1 enables row three of the form.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        ' As with the right side, the tile is re-enabled before it
                                        ' goes home, because the snap had disabled it.
                                        triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                        triangle10_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next
                Next

            Next


        End If

        ' Overlap check on the odd-suffixed tiles (b = 1, 3, 5). A disabled one at exactly this
        ' tile's Top and Left means the spot is already taken. The name test skips triangle10_3,
        ' which is odd-suffixed and now disabled. A clash undoes the placement even after every
        ' colour check passed, and no form is opened.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle10_3.Top = ctrl4.Top And triangle10_3.Left = ctrl4.Left And ctrl4.Name <> "triangle10_3" Then
                                triangle10_3.Enabled = True
                                triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                triangle10_3.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next

        Next


        ' A placement on the left anchor opens a calculseul form. Row one is always filled, row
        ' two only when trd1 is set, and row three only when trh1 is set.
        If trg1 = 1 Then

            '------------------- volet 3 ---------------------------------------
            '-------------------------------------------------------------
            Dim volet3 As calculseul = New calculseul
            ' Show is modeless, so the handler carries on filling the form's boxes after the form
            ' appears.
            volet3.Show()

            ' operation picks the arithmetic. With 1 the pair is shown as neighbour number + this
            ' tile's number, e.g. 5 + 2.
            If operation = 1 Then
                volet3.chiffre1.Text = chiffre2d
                volet3.chiffre2.Text = chiffre1g
                volet3.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, whichever operand compares greater is written first, so with
                ' chiffre2d 5 the row reads 5 - 2, and with 1 it reads 2 - 1. Equal operands take
                ' the Else branch.
                If chiffre2d > chiffre1g Then
                    volet3.chiffre1.Text = chiffre2d
                    volet3.chiffre2.Text = chiffre1g
                Else
                    volet3.chiffre1.Text = chiffre1g
                    volet3.chiffre2.Text = chiffre2d
                End If

                volet3.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) can only be 1 or 2
                ' because Rnd lies in [0, 1), so the two factors appear in either order with even
                ' odds.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    volet3.chiffre1.Text = chiffre2d
                    volet3.chiffre2.Text = chiffre1g
                Else
                    volet3.chiffre1.Text = chiffre1g
                    volet3.chiffre2.Text = chiffre2d

                End If
                volet3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also writes the operand that compares greater first, e.g. 6 and 2 give
                ' 6 : 2.
                If chiffre2d > chiffre1g Then
                    volet3.chiffre1.Text = chiffre2d
                    volet3.chiffre2.Text = chiffre1g
                Else
                    volet3.chiffre1.Text = chiffre1g
                    volet3.chiffre2.Text = chiffre2d

                End If
                volet3.signe1.Text = ":"
            End If


            ' Row two pairs the right neighbour's chiffre3g with chiffre1d, using the same
            ' ordering rules per operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    volet3.chiffre3.Text = chiffre3g
                    volet3.chiffre4.Text = chiffre1d
                    volet3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        volet3.chiffre3.Text = chiffre3g
                        volet3.chiffre4.Text = chiffre1d
                    Else
                        volet3.chiffre3.Text = chiffre1d
                        volet3.chiffre4.Text = chiffre3g
                    End If

                    volet3.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        volet3.chiffre3.Text = chiffre3g
                        volet3.chiffre4.Text = chiffre1d
                    Else
                        volet3.chiffre3.Text = chiffre1d
                        volet3.chiffre4.Text = chiffre3g

                    End If
                    volet3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        volet3.chiffre3.Text = chiffre3g
                        volet3.chiffre4.Text = chiffre1d
                    Else
                        volet3.chiffre3.Text = chiffre1d
                        volet3.chiffre4.Text = chiffre3g

                    End If
                    volet3.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the bottom neighbour's chiffre4h with chiffre1b, again with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    volet3.chiffre5.Text = chiffre4h
                    volet3.chiffre6.Text = chiffre1b
                    volet3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        volet3.chiffre5.Text = chiffre4h
                        volet3.chiffre6.Text = chiffre1b
                    Else
                        volet3.chiffre5.Text = chiffre1b
                        volet3.chiffre6.Text = chiffre4h
                    End If

                    volet3.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        volet3.chiffre5.Text = chiffre4h
                        volet3.chiffre6.Text = chiffre1b
                    Else
                        volet3.chiffre5.Text = chiffre1b
                        volet3.chiffre6.Text = chiffre4h

                    End If
                    volet3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        volet3.chiffre5.Text = chiffre4h
                        volet3.chiffre6.Text = chiffre1b
                    Else
                        volet3.chiffre5.Text = chiffre1b
                        volet3.chiffre6.Text = chiffre4h

                    End If
                    volet3.signe3.Text = ":"
                End If
            End If


            ' A side that found no neighbour shows "/" in both operands and in its result box. The
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                volet3.chiffre3.Text = "/"
                volet3.chiffre4.Text = "/"
                volet3.resultat2.Text = "/"
                volet3.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                volet3.chiffre5.Text = "/"
                volet3.chiffre6.Text = "/"
                volet3.resultat3.Text = "/"
                volet3.resultat3.Enabled = False

            End If

            ' The total box is disabled only when row one is the sole row, since a total needs at
            ' least two results.
            If trd1 = 0 And trh1 = 0 Then
                volet3.total.Text = "/"
                volet3.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row are prefixed with
            ' nombrechiffre and " x". The labels of rows marked "/" are left unchanged.
            If chiffremultiple = 1 Then
                volet3.m1.Text = nombrechiffre & " x"
                volet3.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    volet3.m3.Text = nombrechiffre & " x"
                    volet3.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    volet3.m5.Text = nombrechiffre & " x"
                    volet3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second anchor search, reached only when the left anchor did not snap the tile: a placed
        ' tile to the right. Its g side faces this tile's d side.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()


                                ' The target spot is 30 pixels left of the anchor, with the same
                                ' plus or minus 10 tolerance on each axis. An anchor at Left 130,
                                ' Top 200 targets Left 100, Top 200.
                                If triangle10_3.Top - ctrl.Top <= 10 And triangle10_3.Top - ctrl.Top >= -10 And triangle10_3.Left - (ctrl.Left - 30) <= 10 And triangle10_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' A g side accepts codes 2 and 4. Here the anchor's number
                                    ' lands in chiffre2g and is paired with chiffre1d in row one.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle10_3.Top = ctrl.Top : triangle10_3.Left = ctrl.Left - 30
                                        triangle10_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this anchor path.
                                        gauche = 1

                                    Else

                                        triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                        ' The tile is not disabled yet on this rejection, so only
                                        ' its position is reset.
                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If
                    Next
                Next

            Next

            ' Second side for the right anchor: a placed tile exactly 30 pixels left of this tile.
            ' Its d side meets this tile's g side (chiffre1g), and codes 1 and 4 accept.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()


                                    If triangle10_3.Left - 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            ' The snap disabled the tile, so it is re-enabled as
                                            ' it is sent home.
                                            triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                Next

            End If


            ' Third side for the right anchor: the same 53-pixel bottom search as before, filling
            ' chiffre4h and trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()

                                    If triangle10_3.Top + 53 = ctrl3.Top And triangle10_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                Next


            End If


            ' Same overlap check as for the left anchor. It runs even when trg2 is 0, but on that
            ' path the tile is not disabled and the tests below do nothing.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_3.Top = ctrl4.Top And triangle10_3.Left = ctrl4.Left And ctrl4.Name <> "triangle10_3" Then
                                    triangle10_3.Enabled = True
                                    triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                    triangle10_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' The form's row one pairs the right anchor's chiffre2g with chiffre1d. Row two pairs
            ' the left neighbour's chiffre3d with chiffre1g, and row three pairs chiffre4h with
            ' chiffre1b.
            If trg2 = 1 Then

                '------------------- volet 3 ---------------------------------------
                '-------------------------------------------------------------
                Dim volet3 As calculseul = New calculseul
                volet3.Show()

                If operation = 1 Then
                    volet3.chiffre1.Text = chiffre2g
                    volet3.chiffre2.Text = chiffre1d
                    volet3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Whichever operand compares greater goes first: chiffre2g 4 against chiffre1d
                    ' 3 gives 4 - 3.
                    If chiffre2g > chiffre1d Then
                        volet3.chiffre1.Text = chiffre2g
                        volet3.chiffre2.Text = chiffre1d
                    Else
                        volet3.chiffre1.Text = chiffre1d
                        volet3.chiffre2.Text = chiffre2g
                    End If

                    volet3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Same coin flip as before for the order of the factors.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        volet3.chiffre1.Text = chiffre2g
                        volet3.chiffre2.Text = chiffre1d
                    Else
                        volet3.chiffre1.Text = chiffre1d
                        volet3.chiffre2.Text = chiffre2g

                    End If
                    volet3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        volet3.chiffre1.Text = chiffre2g
                        volet3.chiffre2.Text = chiffre1d
                    Else
                        volet3.chiffre1.Text = chiffre1d
                        volet3.chiffre2.Text = chiffre2g

                    End If
                    volet3.signe1.Text = ":"
                End If

                ' Row two uses trd2, set only by the left-neighbour search of this anchor.
                If trd2 = 1 Then
                    If operation = 1 Then
                        volet3.chiffre3.Text = chiffre3d
                        volet3.chiffre4.Text = chiffre1g
                        volet3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            volet3.chiffre3.Text = chiffre3d
                            volet3.chiffre4.Text = chiffre1g
                        Else
                            volet3.chiffre3.Text = chiffre1g
                            volet3.chiffre4.Text = chiffre3d
                        End If

                        volet3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            volet3.chiffre3.Text = chiffre3d
                            volet3.chiffre4.Text = chiffre1g
                        Else
                            volet3.chiffre3.Text = chiffre1g
                            volet3.chiffre4.Text = chiffre3d

                        End If
                        volet3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            volet3.chiffre3.Text = chiffre3d
                            volet3.chiffre4.Text = chiffre1g
                        Else
                            volet3.chiffre3.Text = chiffre1g
                            volet3.chiffre4.Text = chiffre3d

                        End If
                        volet3.signe2.Text = ":"
                    End If
                End If

                ' Row three uses trh2, set only by the bottom-neighbour search of this anchor.
                If trh2 = 1 Then
                    If operation = 1 Then
                        volet3.chiffre5.Text = chiffre4h
                        volet3.chiffre6.Text = chiffre1b
                        volet3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            volet3.chiffre5.Text = chiffre4h
                            volet3.chiffre6.Text = chiffre1b
                        Else
                            volet3.chiffre5.Text = chiffre1b
                            volet3.chiffre6.Text = chiffre4h
                        End If

                        volet3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            volet3.chiffre5.Text = chiffre4h
                            volet3.chiffre6.Text = chiffre1b
                        Else
                            volet3.chiffre5.Text = chiffre1b
                            volet3.chiffre6.Text = chiffre4h

                        End If
                        volet3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            volet3.chiffre5.Text = chiffre4h
                            volet3.chiffre6.Text = chiffre1b
                        Else
                            volet3.chiffre5.Text = chiffre1b
                            volet3.chiffre6.Text = chiffre4h

                        End If
                        volet3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked with "/" and their result boxes disabled,
                ' exactly as for the left anchor.
                If trd2 = 0 Then
                    volet3.chiffre3.Text = "/"
                    volet3.chiffre4.Text = "/"
                    volet3.resultat2.Text = "/"
                    volet3.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    volet3.chiffre5.Text = "/"
                    volet3.chiffre6.Text = "/"
                    volet3.resultat3.Text = "/"
                    volet3.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    volet3.total.Text = "/"
                    volet3.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule: rows one always, rows two and three only
                ' when their flag is set.
                If chiffremultiple = 1 Then
                    volet3.m1.Text = nombrechiffre & " x"
                    volet3.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        volet3.m3.Text = nombrechiffre & " x"
                        volet3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        volet3.m5.Text = nombrechiffre & " x"
                        volet3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Third anchor search, reached only when neither side anchor matched: a placed tile below.
        ' Its h side faces this tile's bottom number chiffre1b.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()

                                ' Adding 53 compares the tile with the spot 53 pixels above the
                                ' anchor. An anchor at Top 300, Left 100 targets Top 247, Left
                                ' 100, with the same plus or minus 10 tolerance, so a drop at Top
                                ' 255 still passes.
                                If triangle10_3.Top - ctrl.Top + 53 <= 10 And triangle10_3.Top - ctrl.Top + 53 >= -10 And triangle10_3.Left - ctrl.Left <= 10 And triangle10_3.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is snapped exactly 53 pixels above the anchor
                                        ' so that the side searches below can use equality.
                                        triangle10_3.Top = ctrl.Top - 53 : triangle10_3.Left = ctrl.Left
                                        triangle10_3.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                        Exit Sub

                                    End If
                                End If


                            End If
                        End If
                    Next
                Next

            Next

            ' A placed tile exactly 30 pixels to the left, whose d side meets chiffre1g. A match
            ' fills chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()


                                    If triangle10_3.Left - 30 = ctrl2.Left And triangle10_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                Next

            End If


            ' A placed tile exactly 30 pixels to the right, whose g side meets chiffre1d. A match
            ' fills chiffre3g and also sets trd3, the same flag the left-neighbour search uses.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()


                                    If triangle10_3.Left + 30 = ctrl3.Left And triangle10_3.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            ' The snapped tile is re-enabled when this side's
                                            ' colour is rejected.
                                            triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                            triangle10_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next

                Next

            End If

            ' Same overlap check, run against the tile's snapped position above the anchor.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_3.Top = ctrl4.Top And triangle10_3.Left = ctrl4.Left And ctrl4.Name <> "triangle10_3" Then
                                    triangle10_3.Enabled = True
                                    triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left
                                    triangle10_3.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' Row one pairs the lower anchor's chiffre2h with chiffre1b. Row two shows chiffre3d
            ' against chiffre1g whenever trd3 is set.
            If trg3 = 1 Then

                '------------------- volet 3 ---------------------------------------
                '-------------------------------------------------------------
                Dim volet3 As calculseul = New calculseul
                volet3.Show()

                If operation = 1 Then
                    volet3.chiffre1.Text = chiffre2h
                    volet3.chiffre2.Text = chiffre1b
                    volet3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first ordering as in the other branches: chiffre2h 9 against
                    ' chiffre1b 7 gives 9 - 7.
                    If chiffre2h > chiffre1b Then
                        volet3.chiffre1.Text = chiffre2h
                        volet3.chiffre2.Text = chiffre1b
                    Else
                        volet3.chiffre1.Text = chiffre1b
                        volet3.chiffre2.Text = chiffre2h
                    End If

                    volet3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        volet3.chiffre1.Text = chiffre2h
                        volet3.chiffre2.Text = chiffre1b
                    Else
                        volet3.chiffre1.Text = chiffre1b
                        volet3.chiffre2.Text = chiffre2h

                    End If
                    volet3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        volet3.chiffre1.Text = chiffre2h
                        volet3.chiffre2.Text = chiffre1b
                    Else
                        volet3.chiffre1.Text = chiffre1b
                        volet3.chiffre2.Text = chiffre2h

                    End If
                    volet3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        volet3.chiffre3.Text = chiffre3d
                        volet3.chiffre4.Text = chiffre1g
                        volet3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            volet3.chiffre3.Text = chiffre3d
                            volet3.chiffre4.Text = chiffre1g
                        Else
                            volet3.chiffre3.Text = chiffre1g
                            volet3.chiffre4.Text = chiffre3d
                        End If

                        volet3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            volet3.chiffre3.Text = chiffre3d
                            volet3.chiffre4.Text = chiffre1g
                        Else
                            volet3.chiffre3.Text = chiffre1g
                            volet3.chiffre4.Text = chiffre3d

                        End If
                        volet3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            volet3.chiffre3.Text = chiffre3d
                            volet3.chiffre4.Text = chiffre1g
                        Else
                            volet3.chiffre3.Text = chiffre1g
                            volet3.chiffre4.Text = chiffre3d
                        End If
                        volet3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        volet3.chiffre5.Text = chiffre4h
                        volet3.chiffre6.Text = chiffre1b
                        volet3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            volet3.chiffre5.Text = chiffre4h
                            volet3.chiffre6.Text = chiffre1b
                        Else
                            volet3.chiffre5.Text = chiffre1b
                            volet3.chiffre6.Text = chiffre4h
                        End If

                        volet3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            volet3.chiffre5.Text = chiffre4h
                            volet3.chiffre6.Text = chiffre1b
                        Else
                            volet3.chiffre5.Text = chiffre1b
                            volet3.chiffre6.Text = chiffre4h

                        End If
                        volet3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            volet3.chiffre5.Text = chiffre4h
                            volet3.chiffre6.Text = chiffre1b
                        Else
                            volet3.chiffre5.Text = chiffre1b
                            volet3.chiffre6.Text = chiffre4h

                        End If
                        volet3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and their result boxes disabled.
                If trd3 = 0 Then
                    volet3.chiffre3.Text = "/"
                    volet3.chiffre4.Text = "/"
                    volet3.resultat2.Text = "/"
                    volet3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    volet3.chiffre5.Text = "/"
                    volet3.chiffre6.Text = "/"
                    volet3.resultat3.Text = "/"
                    volet3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    volet3.total.Text = "/"
                    volet3.total.Enabled = False
                End If

                ' Multiplier labels are prefixed only on rows whose flag is set.
                If chiffremultiple = 1 Then
                    volet3.m1.Text = nombrechiffre & " x"
                    volet3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        volet3.m3.Text = nombrechiffre & " x"
                        volet3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        volet3.m5.Text = nombrechiffre & " x"
                        volet3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Any of the three anchor searches succeeding counts as one placed tile. Rejections leave
        ' through Exit Sub earlier and never reach this point, so they are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' When no anchor matched, the tile was never disabled, so it only needs to return to
        ' triangle10_2's position and stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_3.Top = triangle10_2.Top : triangle10_3.Left = triangle10_2.Left

        End If

    End Sub


End Class
