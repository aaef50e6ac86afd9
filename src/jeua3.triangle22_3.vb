' Handles the release of a drag on the piece triangle22_3 inside Panel1. It tries to snap the
' piece beside or above a piece that is already placed, checks the colour code of every side it
' touches, and then either locks it in place or sends it back to where triangle22_2 sits. Three
' placements are tried in turn (anchor to the left, anchor to the right, anchor below), each gated
' by the flags of the earlier ones, and each looks for further touching neighbours once snapped.
' Side keys go through couleur_triangle and chiffrage, which share the fields couleur1, couleur,
' chiffre and chiffreg/chiffred/chiffreh with this handler. A successful placement opens a
' calculseul form with one arithmetic row per matched side and raises the piece counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on each mouse-up over triangle22_3, and e.button holds the released button. Value 2
    ''' goes to the swap below, and value 1 also clears _mouseDown. Any other value skips both steps
    ''' but still runs every placement check that follows.
    ''' </summary>
    Private Sub triangle22_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_3.MouseUpEvent

        ' With button 2 this piece is hidden and triangle22_4 is shown at the front in its
        ' place. The placement checks below do not run on triangle22_3.
        If e.button = 2 Then
            triangle22_3.Visible = False
            triangle22_4.Visible = True
            triangle22_4.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then

            ' The flag is cleared before any Exit Sub further down, so every return path of this
            ' handler leaves it False for a button-1 release.
            _mouseDown = False

        End If

        ' These nine flags are shared fields, so they are zeroed on each release. trg1, trg2 and
        ' trg3 record which placement snapped; trd* and trh* record whether a second or third
        ' touching side matched for that placement. A value left over from an earlier drop would
        ' open a form or raise the counter for a drop that never snapped.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own numbers for its three sides. Each one becomes the second
        ' operand of the row for the side it faces: chiffre1g is paired with an anchor found to
        ' the left, chiffre1d with a piece to the right, and chiffre1b with a piece below.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1b = 2

        ' First placement. The loops build 61 × 3 = 183 names, triangle1_2 to triangle61_6, with
        ' even suffixes only. Each name is looked up by walking all of Panel1.Controls; a name
        ' with no matching control simply finds nothing.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only pieces that are locked (Enabled False) count as anchors. They must
                        ' also have a Top above socle1.Top minus one piece height, which leaves
                        ' out any piece on or below that line.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle22_4" gives the key "coul22_4d". The d key is the one
                            ' checked for an anchor that sits to the left of this piece. The
                            ' couleur value tested below is read right after couleur_triangle runs
                            ' on this key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is the snap window: the drop must lie within 10 pixels, either
                            ' way, of the spot 30 pixels right of the anchor at the same Top.
                            ' Example: an anchor at Left 100, Top 200 and a drop at Left 135, Top
                            ' 195 give differences of 5 and -5. The test passes and the piece
                            ' lands at Left 130, Top 200.
                            If (triangle22_3.Top - ctrl.Top <= 10) And (triangle22_3.Top - ctrl.Top >= -10) And (triangle22_3.Left - (ctrl.Left + 30) <= 10) And (triangle22_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' This side accepts colour codes 1 and 4. The other sides accept 2
                                ' or 4 and 3 or 4, so code 4 passes on every side.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage is given the same key in chiffre, and the result
                                    ' is taken from chiffred straight after. It is copied into
                                    ' chiffre2d at once because later d-key lookups in this
                                    ' handler read chiffred again.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap writes exact coordinates, which the neighbour
                                    ' checks below compare with plain equality. Disabling the
                                    ' piece gives it the same mark this handler requires of an
                                    ' anchor.
                                    triangle22_3.Top = ctrl.Top
                                    triangle22_3.Left = ctrl.Left + 30
                                    triangle22_3.Enabled = False
                                    ' The loop goes on after a snap. Any later candidate that is
                                    ' within the window of the new position is also tested, and it
                                    ' can move the piece again or reject it.
                                    trg1 = 1

                                Else

                                    ' On a colour mismatch the piece goes back to triangle22_2's
                                    ' current position and the handler stops. No form is opened
                                    ' and the counter is not touched.
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' This runs only after a snap. It looks for a placed piece exactly 30 pixels to the right
        ' at the same Top, the side opposite the anchor. The test is exact equality, not the ±10
        ' window used for the anchor.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' A piece to the right is checked through its g key, the mirror of
                                ' the d key used for the anchor on the left.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle22_3.Left + 30 = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds this right neighbour's number. The
                                        ' form's second row pairs it with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' A mismatch undoes the snap. The piece returns to
                                        ' triangle22_2's position, is made enabled again so it is
                                        ' no longer a placed piece, and the handler stops before
                                        ' any form is shown.
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        triangle22_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' This third-side check looks for a placed piece exactly 53 pixels lower at the same Left,
        ' checked through its h key. For example, this piece at Top 200 matches a piece at Top
        ' 253.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle22_3.Top + 53 = ctrl3.Top And triangle22_3.Left = ctrl3.Left Then

                                    ' Only colour codes 3 and 4 are accepted on the lower side.
                                    ' The number found is stored in chiffre4h for row three.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        ' As with the right side, a mismatch returns and
                                        ' re-enables the piece, so a snapped drop is never kept
                                        ' half-checked.
                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        triangle22_3.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' Overlap check. Names with odd suffixes (_1, _3, _5) are scanned for a placed piece at
        ' exactly the same Top and Left. The name test skips triangle22_3 itself: it belongs to
        ' this set and has just been disabled by the snap.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then

                                ' When two pieces are stacked, the drop is undone in the same way
                                ' as a colour mismatch. Because the handler exits here, a stacked
                                ' drop leaves no form and no count.
                                triangle22_3.Enabled = True
                                triangle22_3.Top = triangle22_2.Top
                                triangle22_3.Left = triangle22_2.Left
                                triangle22_3.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' This builds the exercise for the first placement. The form is shown first, and its rows
        ' are filled straight after by the assignments below.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' operation chooses the sign for every row: 1 gives "+", 2 gives "-", 3 gives "x" and
            ' 4 gives ":". Any other value leaves the operand and sign boxes unwritten by this
            ' handler.
            If operation = 1 Then

                ' Row one pairs the anchor's facing number, chiffre2d, with this piece's
                ' chiffre1g, in that order for addition.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" and ":", whichever operand compares greater is written first. Example:
                ' chiffre2d 3 against chiffre1g 6 writes 6 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds.
                ' The two factors of "x" therefore come out in random order. Randomize reseeds
                ' from the system timer each time it runs.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"

            End If

            ' Row two is filled only when the right neighbour matched. It pairs chiffre3g with
            ' this piece's chiffre1d under the same ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If
                    calcul.signe2.Text = ":"

                End If

            End If

            ' Row three is filled only when the piece below matched. It pairs chiffre4h with this
            ' piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else

                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.Text = ":"

                End If

            End If

            ' A row with no matching neighbour gets "/" in both operand boxes and in its result
            ' box, and that result box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' When both extra rows are missing, the total box is closed as well, so only row one
            ' is left to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand box of a filled row gets a label of
            ' nombrechiffre followed by " x". Row one is always labelled; rows two and three are
            ' labelled only if their neighbour matched.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " x"

                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"

                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second placement, tried only when the first did not snap. Here the anchor sits to the
        ' right, so the drop is measured against the spot 30 pixels left of it, and the anchor's g
        ' key is checked.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 100 and a drop at Left 75 give 75 -
                                ' 70 = 5. That is inside the window, so the piece lands at Left 70
                                ' on the anchor's Top.
                                If (triangle22_3.Top - ctrl.Top <= 10) And (triangle22_3.Top - ctrl.Top >= -10) And (triangle22_3.Left - (ctrl.Left - 30) <= 10) And (triangle22_3.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle22_3.Top = ctrl.Top
                                        triangle22_3.Left = ctrl.Left - 30
                                        triangle22_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement. Nothing in
                                        ' this handler resets it.
                                        gauche = 1

                                    Else

                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The opposite side now lies 30 pixels to the left and is checked through that piece's
            ' d key. A match stores chiffre3d and sets trd2.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle22_3.Left - 30 = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next
                Next

            End If

            ' The check for a piece below is the same as in the first placement, writing chiffre4h
            ' and setting trh2.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle22_3.Top + 53 = ctrl3.Top And triangle22_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' The same overlap check applies. It undoes a snap that would put this piece on top of
            ' another placed piece.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then

                                    triangle22_3.Enabled = True
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    triangle22_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The rows mirror the first form: the anchor's chiffre2g with chiffre1d, the left
            ' neighbour's chiffre3d with chiffre1g, and the piece below with chiffre1b.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()

                If operation = 1 Then

                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The larger-first ordering for "-" works the same as in the first form.
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If
                    calcul2.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else

                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d

                        End If
                        calcul2.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Rows with no matching neighbour are blanked and disabled exactly as in the first
                ' form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then

                    calcul2.m1.Text = nombrechiffre & " x"

                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"

                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' vers le bas
        If trg1 = 0 And trg2 = 0 Then

            ' Third placement, tried only when neither side placement snapped: this piece goes 53
            ' pixels above the anchor at the same Left.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The Top test measures this piece against ctrl.Top - 53. Example:
                                ' an anchor at Top 300 and a drop at Top 250 give 250 - 300 + 53 =
                                ' 3, inside the window, so the piece lands at Top 247.
                                If (triangle22_3.Top - ctrl.Top + 53 <= 10) And (triangle22_3.Top - ctrl.Top + 53 >= -10) And (triangle22_3.Left - ctrl.Left <= 10) And (triangle22_3.Left - ctrl.Left >= -10) Then

                                    ' The anchor below is checked through its h key and must carry
                                    ' code 3 or 4. The same rule applies to a piece below in the
                                    ' other placements.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle22_3.Top = ctrl.Top - 53
                                        triangle22_3.Left = ctrl.Left
                                        triangle22_3.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle22_3.Top = triangle22_2.Top
                                        triangle22_3.Left = triangle22_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Both side neighbours are then looked for: one 30 pixels to the left through its d
            ' key, and one 30 pixels to the right through its g key.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle22_3.Left - 30 = ctrl2.Left And triangle22_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True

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

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle22_3.Left + 30 = ctrl3.Left And triangle22_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            ' The right-side match also sets trd3, as the
                                            ' left-side match does. No step in this handler sets
                                            ' trh3, so after being zeroed at the top it stays 0
                                            ' through this branch.
                                            trd3 = 1

                                        Else

                                            triangle22_3.Top = triangle22_2.Top
                                            triangle22_3.Left = triangle22_2.Left
                                            triangle22_3.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' The overlap check is repeated for this placement before any form is opened.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle22_3.Top = ctrl4.Top And triangle22_3.Left = ctrl4.Left And ctrl4.Name <> "triangle22_3" Then

                                    triangle22_3.Enabled = True
                                    triangle22_3.Top = triangle22_2.Top
                                    triangle22_3.Left = triangle22_2.Left
                                    triangle22_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Row one pairs the anchor's chiffre2h with this piece's chiffre1b, and row two reads
            ' chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else

                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h

                    End If
                    calcul3.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else

                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = ":"

                    End If

                End If

                ' This row is written only if trh3 is 1; otherwise the block further down fills it
                ' with "/" placeholders.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else

                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h

                        End If
                        calcul3.signe3.Text = ":"

                    End If

                End If

                ' Missing rows are blanked here using the same rules as in the other two forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    calcul3.m1.Text = nombrechiffre & " x"

                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"

                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' compteur
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' A snap in any one of the three placements counts as one piece placed, however many
            ' sides matched. The compteur box shows the running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' This is reached when nothing snapped, because no anchor was inside any window. The piece
        ' goes back to triangle22_2's position, and its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_3.Top = triangle22_2.Top
            triangle22_3.Left = triangle22_2.Left
        End If

    End Sub
End Class
