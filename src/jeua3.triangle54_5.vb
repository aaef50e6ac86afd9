' Handles the release of the draggable piece triangle54_5 in Panel1. It decides whether the piece
' fits against pieces already placed and, if it does, opens a calculseul window filled with the
' arithmetic rows that the new contacts create. Three placements are tried in a fixed order: to
' the right of a placed piece, to its left, then on top of it, and each later attempt runs only
' when the earlier ones found no anchor. Every attempt snaps within a 10-pixel tolerance, then
' looks for extra placed neighbours at exact offsets, and sends the piece back to triangle54_2's
' position on a mismatch. The state lives in variables declared outside the handler, so the flags
' are cleared first, and couleur1 and chiffre must be set before each call that reads them.
Imports quaderen.Module2

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' A piece counts as placed when its Enabled is False. Every neighbour search below considers
    ''' only controls in that state, and a successful snap disables triangle54_5, so afterwards it
    ''' matches the same test.
    ''' </summary>
    Private Sub triangle54_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_5.MouseUpEvent


        ' The right button hides this piece and brings triangle54_6 to the front. The snap logic
        ' below does not run for triangle54_5.
        If e.button = 2 Then
            ' Swapping visibility hands over to triangle54_6 at its own position. BringToFront
            ' raises it in Panel1's z-order so it is not drawn under other pieces.
            triangle54_5.Visible = False
            triangle54_6.Visible = True
            triangle54_6.BringToFront()
            Exit Sub

        End If

        ' The left button ends the drag, while the placement logic below runs for any button but the
        ' right one.
        If e.button = 1 Then
            _mouseDown = False

        End If


        ' These nine flags keep their values between calls, so they are cleared here. Without the
        ' reset, a flag left by an earlier drop could route this release into the wrong attempt or
        ' open a window for a contact that no longer exists. Suffixes 1, 2 and 3 belong to the
        ' right-of, left-of and on-top attempts. trg marks the anchor, trd a side neighbour and
        ' trh a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are fixed values for triangle54_5 itself, each paired with a neighbour value to
        ' build one row of the window. chiffre1g goes against a piece touching its left, chiffre1d
        ' against a piece touching its right, and chiffre1b against a piece below it.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 2

        ' First attempt: place the piece to the right of an already placed piece. Candidate names
        ' are triangle<a>_<b> with a from 1 to 61 and b in 2, 4, 6, so only even-suffixed pieces
        ' serve as anchors here. Each name costs a full pass over Panel1.Controls.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2

                ' With a = 12 and b = 4 the name is triangle12_4. Mid from position 9 skips the
                ' eight letters of triangle and yields 12_4.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls()

                    If ctrl.Name = triangle Then

                        ' An anchor must already be placed, and its Top must be more than one
                        ' triangle1_1 height above socle1.Top. A piece whose Top lies within that
                        ' band above socle1 is never used as an anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'Condition de cliquage

                            ' The key names the anchor's d side, for example coul12_4d for
                            ' triangle12_4. couleur is read right after couleur_triangle, so the
                            ' check below depends on what that call leaves for this key, and
                            ' couleur1 has to be set first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is an inclusive 10-pixel window around the slot 30 pixels right
                            ' of the anchor at the same Top. Example: an anchor at Left 100, Top
                            ' 200 and a drop at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200
                            ' = -5, so the piece snaps to Left 130, Top 200. A drop at Left 141
                            ' gives 11 and this anchor is ignored.
                            If triangle54_5.Top - ctrl.Top <= 10 And triangle54_5.Top - ctrl.Top >= -10 And triangle54_5.Left - (ctrl.Left + 30) <= 10 And triangle54_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 3 or 4 on the anchor's d side accepts the piece.
                                ' Any other value for an anchor inside the tolerance rejects the
                                ' whole drop.
                                If couleur = 3 Or couleur = 4 Then ' Condition d' emboitement

                                    ' chiffre uses the same key as couleur1, so chiffrage reads
                                    ' the same side of the same anchor. Its result, taken from
                                    ' chiffred, becomes chiffre2d for row 1 of the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Aligning exactly on the anchor slot is what lets the
                                    ' exact-offset searches below find neighbours. Disabling the
                                    ' piece marks it as placed.
                                    triangle54_5.Top = ctrl.Top
                                    triangle54_5.Left = ctrl.Left + 30
                                    triangle54_5.Enabled = False

                                    ' trg1 = 1 turns on the neighbour searches and the window for
                                    ' this attempt, and keeps the other two attempts from running.
                                    trg1 = 1

                                Else
                                    ' Rejection: the piece returns to triangle54_2's position and
                                    ' the handler exits, so the counter is not incremented and no
                                    ' window opens.
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next

            Next

        Next




        ' With an anchor found, look for a placed piece exactly 30 pixels to the right of
        ' triangle54_5 at the same Top. No tolerance and no socle1 height limit apply here,
        ' because the piece has already been aligned by the snap.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls()

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The g side of the right-hand neighbour is the one touching
                                ' triangle54_5, so its key ends in g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Equality is exact. With the piece at Left 130, Top 200, only a
                                ' placed piece at Left 160, Top 200 qualifies, and one pixel off
                                ' means the neighbour is ignored rather than rejected.
                                If triangle54_5.Left + 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then

                                    ' A g side accepts colours 1 or 4, as a d side accepts 3 or 4.
                                    ' A touching neighbour with another colour sends the piece
                                    ' back and re-enables it, undoing the placement made above.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g feeds row 2, paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        triangle54_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If


        ' Same pattern for a piece directly below, exactly 53 pixels lower at the same Left. Any
        ' colour from 1 to 4 on its h side is accepted, and other values reject the drop.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls()

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' For example, the piece at Top 200, Left 130 looks only for a
                                ' placed piece at Top 253, Left 130.
                                If triangle54_5.Top + 53 = ctrl3.Top And triangle54_5.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        ' chiffre4h feeds row 3, paired with chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left
                                        triangle54_5.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next



                Next

            Next


        End If

        ' Overlap guard: the odd-suffixed names triangle<h>_1, _3 and _5 are checked for a placed
        ' piece at exactly the piece's current position, and the name test keeps triangle54_5 from
        ' matching itself. A hit resets the piece and exits even after a successful snap, so
        ' nothing is counted or shown. This loop runs whether or not the first attempt snapped.
        For h = 1 To 61 Step 1

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls()


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then

                                ' Enabled goes back to True so the returned piece is no longer
                                ' treated as placed by the Enabled = False tests.
                                triangle54_5.Enabled = True
                                triangle54_5.Top = triangle54_2.Top
                                triangle54_5.Left = triangle54_2.Left
                                triangle54_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next

        Next


        ' Window for the first attempt. A new local calculseul instance is created and shown each
        ' time, then its fields are filled. Row 1 pairs chiffre2d with chiffre1g.
        If trg1 = 1 Then


            Dim calculmultipletriangleouviber As New calculseul()
            calculmultipletriangleouviber.Show()


            ' operation picks the sign. With 1, the anchor value comes first and the sign is +.
            ' With 2 and 4, the larger value comes first. With 3, the order is random and the sign
            ' is x. Example for 2: chiffre2d at 5 and chiffre1g at 3 give 5 - 3, while chiffre2d
            ' at 2 gives 3 - 2. Any other operation value leaves the row untouched.
            If operation = 1 Then
                calculmultipletriangleouviber.chiffre1.Text = chiffre2d
                calculmultipletriangleouviber.chiffre2.Text = chiffre1g
                calculmultipletriangleouviber.signe1.Text = "+"
            ElseIf operation = 2 Then

                If chiffre2d > chiffre1g Then
                    calculmultipletriangleouviber.chiffre1.Text = chiffre2d
                    calculmultipletriangleouviber.chiffre2.Text = chiffre1g
                Else
                    calculmultipletriangleouviber.chiffre1.Text = chiffre1g
                    calculmultipletriangleouviber.chiffre2.Text = chiffre2d
                End If

                calculmultipletriangleouviber.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize seeds from the system timer. Rnd returns a value from 0 up to but not
                ' including 1, so Rnd() * 2 + 1 lies in [1, 3) and Int gives 1 or 2. For example
                ' 0.73 gives 2.46 and then 2, which puts chiffre1g first.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calculmultipletriangleouviber.chiffre1.Text = chiffre2d
                    calculmultipletriangleouviber.chiffre2.Text = chiffre1g
                Else
                    calculmultipletriangleouviber.chiffre1.Text = chiffre1g
                    calculmultipletriangleouviber.chiffre2.Text = chiffre2d
                End If
                calculmultipletriangleouviber.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calculmultipletriangleouviber.chiffre1.Text = chiffre2d
                    calculmultipletriangleouviber.chiffre2.Text = chiffre1g

                Else
                    calculmultipletriangleouviber.chiffre1.Text = chiffre1g
                    calculmultipletriangleouviber.chiffre2.Text = chiffre2d

                End If

                calculmultipletriangleouviber.signe1.Text = ":"

            End If


            ' Row 2 is filled only when a right-hand neighbour was accepted, using the same
            ' per-operation ordering as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculmultipletriangleouviber.chiffre3.Text = chiffre3g
                    calculmultipletriangleouviber.chiffre4.Text = chiffre1d
                    calculmultipletriangleouviber.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculmultipletriangleouviber.chiffre3.Text = chiffre3g
                        calculmultipletriangleouviber.chiffre4.Text = chiffre1d
                    Else
                        calculmultipletriangleouviber.chiffre3.Text = chiffre1d
                        calculmultipletriangleouviber.chiffre4.Text = chiffre3g
                    End If
                    calculmultipletriangleouviber.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculmultipletriangleouviber.chiffre3.Text = chiffre3g
                        calculmultipletriangleouviber.chiffre4.Text = chiffre1d
                    Else
                        calculmultipletriangleouviber.chiffre3.Text = chiffre1d
                        calculmultipletriangleouviber.chiffre4.Text = chiffre3g
                    End If
                    calculmultipletriangleouviber.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculmultipletriangleouviber.chiffre3.Text = chiffre3g
                        calculmultipletriangleouviber.chiffre4.Text = chiffre1d
                    Else
                        calculmultipletriangleouviber.chiffre3.Text = chiffre1d
                        calculmultipletriangleouviber.chiffre4.Text = chiffre3g
                    End If

                    calculmultipletriangleouviber.signe2.Text = ":"

                End If

            End If

            ' Row 3, for the piece below, follows the same rules with chiffre4h and chiffre1b.
            If trh1 = 1 Then


                If operation = 1 Then
                    calculmultipletriangleouviber.chiffre5.Text = chiffre4h
                    calculmultipletriangleouviber.chiffre6.Text = chiffre1b
                    calculmultipletriangleouviber.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculmultipletriangleouviber.chiffre5.Text = chiffre4h
                        calculmultipletriangleouviber.chiffre6.Text = chiffre1b
                    Else
                        calculmultipletriangleouviber.chiffre5.Text = chiffre1b
                        calculmultipletriangleouviber.chiffre6.Text = chiffre4h
                    End If


                    calculmultipletriangleouviber.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculmultipletriangleouviber.chiffre5.Text = chiffre4h
                        calculmultipletriangleouviber.chiffre6.Text = chiffre1b
                    Else
                        calculmultipletriangleouviber.chiffre5.Text = chiffre1b
                        calculmultipletriangleouviber.chiffre6.Text = chiffre4h
                    End If


                    calculmultipletriangleouviber.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculmultipletriangleouviber.chiffre5.Text = chiffre4h
                        calculmultipletriangleouviber.chiffre6.Text = chiffre1b
                    Else
                        calculmultipletriangleouviber.chiffre5.Text = chiffre1b
                        calculmultipletriangleouviber.chiffre6.Text = chiffre4h
                    End If

                    calculmultipletriangleouviber.signe3.Text = ":"


                End If

            End If


            ' A row without a neighbour shows / for both operands and the result. The result box
            ' is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculmultipletriangleouviber.chiffre3.Text = "/"
                calculmultipletriangleouviber.chiffre4.Text = "/"
                calculmultipletriangleouviber.resultat2.Text = "/"
                calculmultipletriangleouviber.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                calculmultipletriangleouviber.chiffre5.Text = "/"
                calculmultipletriangleouviber.chiffre6.Text = "/"
                calculmultipletriangleouviber.resultat3.Text = "/"
                calculmultipletriangleouviber.resultat3.Enabled = False

            End If

            ' With neither extra row, the total field is filled with / and disabled the same way.
            If trd1 = 0 And trh1 = 0 Then
                calculmultipletriangleouviber.total.Text = "/"
                calculmultipletriangleouviber.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the labels of each filled row get nombrechiffre followed
            ' by x. m1 and m2 go with row 1, m3 and m4 with row 2, and m5 and m6 with row 3. With
            ' nombrechiffre at 10, each such label reads 10 x.
            If chiffremultiple = 1 Then

                calculmultipletriangleouviber.m1.Text = nombrechiffre & " x"
                calculmultipletriangleouviber.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculmultipletriangleouviber.m3.Text = nombrechiffre & " x"
                    calculmultipletriangleouviber.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then

                    calculmultipletriangleouviber.m5.Text = nombrechiffre & " x"
                    calculmultipletriangleouviber.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If


        ' Second attempt, only when the first found no anchor: place the piece 30 pixels left of a
        ' placed piece. It tests the anchor's g side with the same 10-pixel tolerance and the same
        ' socle1 height limit.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls()

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'Condition de cliquage

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 172,
                                ' Top 108 give 172 - 170 = 2 and 8, both in range, so the piece
                                ' snaps to Left 170, Top 100.
                                If triangle54_5.Top - ctrl.Top <= 10 And triangle54_5.Top - ctrl.Top >= -10 And triangle54_5.Left - (ctrl.Left - 30) <= 10 And triangle54_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' A g side accepts colours 1 or 4. chiffre2g then goes into
                                    ' row 1 against chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then ' Condition d' emboitement

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle54_5.Top = ctrl.Top
                                        triangle54_5.Left = ctrl.Left - 30
                                        triangle54_5.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left

                                        Exit Sub

                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' From the snapped position, look for a placed piece exactly 30 pixels to the left,
            ' tested on its d side with colours 3 or 4. Its value becomes chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls()

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' With the piece at Left 170, Top 100, only a placed piece at
                                    ' Left 140, Top 100 qualifies.
                                    If triangle54_5.Left - 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If


            ' Below-neighbour search as in the first attempt. It writes the same chiffre4h, which
            ' works because only one attempt builds a window per release.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle54_5.Top + 53 = ctrl3.Top And triangle54_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Same overlap guard as in the first attempt, applied to this placement.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls()

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then

                                    triangle54_5.Enabled = True
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    triangle54_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second attempt. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, with the same
            ' ordering per operation.
            If trg2 = 1 Then


                Dim calculmultipletriangle3 As New calculseul()
                calculmultipletriangle3.Show()


                If operation = 1 Then

                    calculmultipletriangle3.chiffre1.Text = chiffre2g
                    calculmultipletriangle3.chiffre2.Text = chiffre1d
                    calculmultipletriangle3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calculmultipletriangle3.chiffre1.Text = chiffre2g
                        calculmultipletriangle3.chiffre2.Text = chiffre1d
                    Else
                        calculmultipletriangle3.chiffre1.Text = chiffre1d
                        calculmultipletriangle3.chiffre2.Text = chiffre2g
                    End If

                    calculmultipletriangle3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculmultipletriangle3.chiffre1.Text = chiffre2g
                        calculmultipletriangle3.chiffre2.Text = chiffre1d
                    Else
                        calculmultipletriangle3.chiffre1.Text = chiffre1d
                        calculmultipletriangle3.chiffre2.Text = chiffre2g
                    End If
                    calculmultipletriangle3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculmultipletriangle3.chiffre1.Text = chiffre2g
                        calculmultipletriangle3.chiffre2.Text = chiffre1d
                    Else
                        calculmultipletriangle3.chiffre1.Text = chiffre1d
                        calculmultipletriangle3.chiffre2.Text = chiffre2g
                    End If
                    calculmultipletriangle3.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculmultipletriangle3.chiffre3.Text = chiffre3d
                        calculmultipletriangle3.chiffre4.Text = chiffre1g
                        calculmultipletriangle3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculmultipletriangle3.chiffre3.Text = chiffre3d
                            calculmultipletriangle3.chiffre4.Text = chiffre1g
                        Else
                            calculmultipletriangle3.chiffre3.Text = chiffre1g
                            calculmultipletriangle3.chiffre4.Text = chiffre3d
                        End If

                        calculmultipletriangle3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculmultipletriangle3.chiffre3.Text = chiffre3d
                            calculmultipletriangle3.chiffre4.Text = chiffre1g
                        Else
                            calculmultipletriangle3.chiffre3.Text = chiffre1g
                            calculmultipletriangle3.chiffre4.Text = chiffre3d
                        End If
                        calculmultipletriangle3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculmultipletriangle3.chiffre3.Text = chiffre3d
                            calculmultipletriangle3.chiffre4.Text = chiffre1g
                        Else
                            calculmultipletriangle3.chiffre3.Text = chiffre1g
                            calculmultipletriangle3.chiffre4.Text = chiffre3d
                        End If
                        calculmultipletriangle3.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculmultipletriangle3.chiffre5.Text = chiffre4h
                        calculmultipletriangle3.chiffre6.Text = chiffre1b
                        calculmultipletriangle3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculmultipletriangle3.chiffre5.Text = chiffre4h
                            calculmultipletriangle3.chiffre6.Text = chiffre1b
                        Else
                            calculmultipletriangle3.chiffre5.Text = chiffre1b
                            calculmultipletriangle3.chiffre6.Text = chiffre4h
                        End If

                        calculmultipletriangle3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculmultipletriangle3.chiffre5.Text = chiffre4h
                            calculmultipletriangle3.chiffre6.Text = chiffre1b
                        Else
                            calculmultipletriangle3.chiffre5.Text = chiffre1b
                            calculmultipletriangle3.chiffre6.Text = chiffre4h
                        End If
                        calculmultipletriangle3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculmultipletriangle3.chiffre5.Text = chiffre4h
                            calculmultipletriangle3.chiffre6.Text = chiffre1b
                        Else
                            calculmultipletriangle3.chiffre5.Text = chiffre1b
                            calculmultipletriangle3.chiffre6.Text = chiffre4h
                        End If
                        calculmultipletriangle3.signe3.Text = ":"
                    End If

                End If

                ' Missing rows are marked / and disabled as in the first attempt.
                If trd2 = 0 Then
                    calculmultipletriangle3.chiffre3.Text = "/"
                    calculmultipletriangle3.chiffre4.Text = "/"
                    calculmultipletriangle3.resultat2.Text = "/"
                    calculmultipletriangle3.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculmultipletriangle3.chiffre5.Text = "/"
                    calculmultipletriangle3.chiffre6.Text = "/"
                    calculmultipletriangle3.resultat3.Text = "/"
                    calculmultipletriangle3.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculmultipletriangle3.total.Text = "/"
                    calculmultipletriangle3.total.Enabled = False
                End If

                ' Labels are prefixed only for the rows that were filled.
                If chiffremultiple = 1 Then

                    calculmultipletriangle3.m1.Text = nombrechiffre & " x"
                    calculmultipletriangle3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculmultipletriangle3.m3.Text = nombrechiffre & " x"
                        calculmultipletriangle3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        calculmultipletriangle3.m5.Text = nombrechiffre & " x"
                        calculmultipletriangle3.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If


        ' Third attempt, only when neither side placement found an anchor: set the piece on top of
        ' a placed piece, 53 pixels above its Top at the same Left, testing the anchor's h side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls()

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'Condition de cliquage

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The vertical term piece.Top - anchor.Top + 53 is 0 when the
                                ' piece sits exactly 53 pixels above the anchor. Example: an
                                ' anchor at Top 300, Left 50 and a drop at Top 240, Left 56 give
                                ' 240 - 300 + 53 = -7 and 6, so the piece snaps to Top 247, Left
                                ' 50.
                                If triangle54_5.Top - ctrl.Top + 53 <= 10 And triangle54_5.Top - ctrl.Top + 53 >= -10 And triangle54_5.Left - ctrl.Left <= 10 And triangle54_5.Left - ctrl.Left >= -10 Then

                                    ' Any colour 1 to 4 on the anchor's h side accepts the piece.
                                    ' chiffre2h then goes into row 1 against chiffre1b.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then ' Condition d' emboitement

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle54_5.Top = ctrl.Top - 53
                                        triangle54_5.Left = ctrl.Left
                                        triangle54_5.Enabled = False


                                        trg3 = 1

                                    Else

                                        triangle54_5.Top = triangle54_2.Top
                                        triangle54_5.Left = triangle54_2.Left

                                        Exit Sub

                                    End If


                                End If


                            End If

                        End If
                    Next
                Next
            Next

            ' From the raised position, a placed piece exactly 30 pixels to the left is tested on
            ' its d side with colours 3 or 4, storing chiffre3d and setting trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle54_5.Left - 30 = ctrl2.Left And triangle54_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' A placed piece exactly 30 pixels to the right at the same Top is tested on its g
            ' side with colours 1 or 4. A match stores chiffre3g and also sets trd3.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls()

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle54_5.Left + 30 = ctrl3.Left And triangle54_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle54_5.Top = triangle54_2.Top
                                            triangle54_5.Left = triangle54_2.Left
                                            triangle54_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next


            End If

            ' Overlap guard for the raised placement, with the same reset and exit.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls()

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle54_5.Top = ctrl4.Top And triangle54_5.Left = ctrl4.Left And ctrl4.Name <> "triangle54_5" Then

                                    triangle54_5.Enabled = True
                                    triangle54_5.Top = triangle54_2.Top
                                    triangle54_5.Left = triangle54_2.Left
                                    triangle54_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third attempt. Row 1 pairs chiffre2h with chiffre1b, and row 2, when
            ' trd3 is set, pairs chiffre3d with chiffre1g. The ordering rules per operation match
            ' the other windows.
            If trg3 = 1 Then

                Dim calculmultipletriangle4 As New calculseul()
                calculmultipletriangle4.Show()

                If operation = 1 Then
                    calculmultipletriangle4.chiffre1.Text = chiffre2h
                    calculmultipletriangle4.chiffre2.Text = chiffre1b
                    calculmultipletriangle4.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculmultipletriangle4.chiffre1.Text = chiffre2h
                        calculmultipletriangle4.chiffre2.Text = chiffre1b
                    Else
                        calculmultipletriangle4.chiffre1.Text = chiffre1b
                        calculmultipletriangle4.chiffre2.Text = chiffre2h
                    End If

                    calculmultipletriangle4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calculmultipletriangle4.chiffre1.Text = chiffre2h
                        calculmultipletriangle4.chiffre2.Text = chiffre1b
                    Else
                        calculmultipletriangle4.chiffre1.Text = chiffre1b
                        calculmultipletriangle4.chiffre2.Text = chiffre2h
                    End If
                    calculmultipletriangle4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculmultipletriangle4.chiffre1.Text = chiffre2h
                        calculmultipletriangle4.chiffre2.Text = chiffre1b
                    Else
                        calculmultipletriangle4.chiffre1.Text = chiffre1b
                        calculmultipletriangle4.chiffre2.Text = chiffre2h
                    End If
                    calculmultipletriangle4.signe1.Text = ":"


                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calculmultipletriangle4.chiffre3.Text = chiffre3d
                        calculmultipletriangle4.chiffre4.Text = chiffre1g
                        calculmultipletriangle4.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculmultipletriangle4.chiffre3.Text = chiffre3d
                            calculmultipletriangle4.chiffre4.Text = chiffre1g
                        Else
                            calculmultipletriangle4.chiffre3.Text = chiffre1g
                            calculmultipletriangle4.chiffre4.Text = chiffre3d
                        End If
                        calculmultipletriangle4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculmultipletriangle4.chiffre3.Text = chiffre3d
                            calculmultipletriangle4.chiffre4.Text = chiffre1g
                        Else
                            calculmultipletriangle4.chiffre3.Text = chiffre1g
                            calculmultipletriangle4.chiffre4.Text = chiffre3d
                        End If
                        calculmultipletriangle4.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculmultipletriangle4.chiffre3.Text = chiffre3d
                            calculmultipletriangle4.chiffre4.Text = chiffre1g
                        Else
                            calculmultipletriangle4.chiffre3.Text = chiffre1g
                            calculmultipletriangle4.chiffre4.Text = chiffre3d
                        End If


                        calculmultipletriangle4.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        calculmultipletriangle4.chiffre5.Text = chiffre4h
                        calculmultipletriangle4.chiffre6.Text = chiffre1b
                        calculmultipletriangle4.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculmultipletriangle4.chiffre5.Text = chiffre4h
                            calculmultipletriangle4.chiffre6.Text = chiffre1b
                        Else
                            calculmultipletriangle4.chiffre5.Text = chiffre1b
                            calculmultipletriangle4.chiffre6.Text = chiffre4h
                        End If


                        calculmultipletriangle4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calculmultipletriangle4.chiffre5.Text = chiffre4h
                            calculmultipletriangle4.chiffre6.Text = chiffre1b
                        Else
                            calculmultipletriangle4.chiffre5.Text = chiffre1b
                            calculmultipletriangle4.chiffre6.Text = chiffre4h
                        End If


                        calculmultipletriangle4.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculmultipletriangle4.chiffre5.Text = chiffre4h
                            calculmultipletriangle4.chiffre6.Text = chiffre1b
                        Else
                            calculmultipletriangle4.chiffre5.Text = chiffre1b
                            calculmultipletriangle4.chiffre6.Text = chiffre4h
                        End If


                        calculmultipletriangle4.signe3.Text = ":"

                    End If

                End If


                ' Rows without a neighbour are marked / and disabled as in the other attempts.
                If trd3 = 0 Then
                    calculmultipletriangle4.chiffre3.Text = "/"
                    calculmultipletriangle4.chiffre4.Text = "/"
                    calculmultipletriangle4.resultat2.Text = "/"
                    calculmultipletriangle4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculmultipletriangle4.chiffre5.Text = "/"
                    calculmultipletriangle4.chiffre6.Text = "/"
                    calculmultipletriangle4.resultat3.Text = "/"
                    calculmultipletriangle4.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculmultipletriangle4.total.Text = "/"
                    calculmultipletriangle4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calculmultipletriangle4.m1.Text = nombrechiffre & " x"
                    calculmultipletriangle4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculmultipletriangle4.m3.Text = nombrechiffre & " x"
                        calculmultipletriangle4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calculmultipletriangle4.m5.Text = nombrechiffre & " x"
                        calculmultipletriangle4.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If


        ' A successful snap in any attempt counts as one placed piece, so compteurtriangle grows
        ' by 1 and is shown in compteur. Every rejection exits earlier and does not reach this
        ' point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If

        ' A release that found no anchor in any attempt returns the piece to triangle54_2's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_5.Top = triangle54_2.Top
            triangle54_5.Left = triangle54_2.Left
        End If

    End Sub

End Class
