' Handles the release of the draggable triangle piece triangle36_1 on Panel1. A right-button
' release swaps it for triangle36_2; any other release tries to snap it next to a piece already on
' the board. Three placements are tried in order: to the right of a placed piece, to its left,
' then on top of it. Each one checks a ±10 pixel window, matches edge codes through
' couleur_triangle and reads edge numbers through chiffrage, for the touching side and for any
' further neighbour. All state flows through form-level fields (couleur1, couleur, chiffre,
' chiffred/g/h and the tr flags), so couleur1 or chiffre must be assigned before each call that
' reads it. On success a new calculseul window is filled with one to three arithmetic pairs and
' the piece counter rises; on refusal the piece goes back to triangle36_2's location.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each attempt either ends the handler on a colour mismatch or an overlap, or sets its tr
    ''' flags. The second attempt runs only if the first found no snap, and the third only if
    ''' neither did, so at most one of trg1, trg2 and trg3 ends up as 1.
    ''' </summary>
    Private Sub triangle36_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_1.MouseUpEvent
        ' Button code 2 is the right button: the piece is swapped for triangle36_2, which is
        ' brought to the front, and no placement logic runs.
        If e.button = 2 Then
            triangle36_1.Visible = False
            triangle36_2.Visible = True
            triangle36_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. The placement checks below run for any
        ' button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags restart at 0 on every release. The trg flags record which of the three
        ' snaps happened, and the trd and trh flags record whether the second side and the lower
        ' side also found a neighbour. The form-filling code reads them to decide which rows to
        ' fill or blank out.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge numbers of this piece. chiffre1g is paired with a left-hand
        ' neighbour's right value, chiffre1d with a right-hand neighbour's left value, and
        ' chiffre1b with the value of the piece touching it vertically.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1b = 6
        ' First attempt: find a placed piece that triangle36_1 was dropped just to the right of.
        ' Candidate names run from triangle1_2 to triangle61_6 with even suffixes only. Each name
        ' triggers a full pass over Panel1.Controls, so 183 passes in all.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already on the board, since a
                        ' successful snap disables the piece. Pieces whose Top is not above
                        ' socle1.Top minus triangle1_1's height cannot serve as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter "triangle" prefix, so
                            ' triangle12_4 yields "coul12_4d". The trailing letter selects which
                            ' edge of the anchor is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from the name in couleur1, and its outcome is
                            ' read from couleur on the next lines, so couleur1 must be set first.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels on each axis of the slot 30
                            ' pixels right of the anchor. Example: anchor at Left 100, Top 200 and
                            ' release at Left 135, Top 195 give 135 - 130 = 5 and 195 - 200 = -5,
                            ' both inside, so the piece snaps to Left 130, Top 200.
                            If triangle36_1.Top - ctrl.Top <= 10 And triangle36_1.Top - ctrl.Top >= -10 And triangle36_1.Left - (ctrl.Left + 30) <= 10 And triangle36_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 or 4 on this edge of the anchor accept the piece.
                                ' Any other code is a mismatch that sends the piece home and ends
                                ' the handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage runs on the name in
                                    ' chiffre. It is copied into chiffre2d because the later
                                    ' chiffrage calls go through the same fields.
                                    chiffre2d = chiffred
                                    triangle36_1.Top = ctrl.Top
                                    triangle36_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so later drops of
                                    ' other pieces can use it as an anchor or neighbour.
                                    triangle36_1.Enabled = False
                                    ' The scan is not left after a match, so if a further anchor
                                    ' also lies within the window, its position and value replace
                                    ' these.
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: the piece returns to the spot held by
                                    ' triangle36_2, and no further checks run.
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


        ' Second side: now that the piece sits at exact coordinates, look for a placed piece
        ' exactly 30 pixels to its right. That piece's left edge must carry code 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' Same even-suffix name range as the anchor scan, but the socle1 height filter
                    ' does not apply to neighbours.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here, unlike the ±10 window of the first
                                ' scan, because triangle36_1 has just been snapped to coordinates
                                ' derived from the anchor.
                                If triangle36_1.Left + 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 makes the form fill its second row with chiffre3g.
                                        trd1 = 1
                                    Else
                                        ' A mismatch against the second neighbour undoes the snap:
                                        ' the piece goes home and is enabled again, since the
                                        ' first scan disabled it.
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

        ' Lower side: a placed piece whose Top is exactly 53 pixels greater, at the same Left, is
        ' treated as the neighbour below. Its edge must carry code 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The h suffix picks the lower neighbour's edge, so triangle20_2
                                ' gives "coul20_2h".
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the piece snapped at Top 200, Left 130, a placed
                                ' piece at Top 253, Left 130 is checked, while one at Top 250 is
                                ' not.
                                If triangle36_1.Top + 53 = ctrl3.Top And triangle36_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        ' trh1 makes the form fill its third row with chiffre4h.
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

        ' Overlap check, run whether or not a snap happened. Any placed piece with an odd suffix
        ' at exactly the same Top and Left refuses the drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle36_1 itself has an odd suffix and is disabled after a snap,
                            ' so its own name is excluded to keep it from matching itself.
                            If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1" Then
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


        ' appel du formulaire calculseul.vb et envoi des données

        If trg1 = 1 Then

            ' Each accepted drop opens a new calculseul window. Show does not wait, so the rest of
            ' the handler fills its fields while the window is already visible.
            Dim f As New calculseul
            f.Show()

            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves the first row's fields as the form has them.
            If operation = 1 Then
                f.chiffre1.Text = chiffre2d
                f.chiffre2.Text = chiffre1g
                f.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. Example: chiffre2d 2 against
                ' chiffre1g 3 fails the test, so the row reads 3 - 2. Equal values take the Else
                ' branch, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw. Rnd returns a value in
                ' [0,1), so 2 * Rnd() + 1 lies in [1,3) and Int gives 1 or 2 with about equal
                ' odds. This picks the operand order for multiplication at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction; e.g. 6 and 3 give 6
                ' : 3.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g
                Else
                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d
                End If
                f.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's value chiffre3g with this piece's chiffre1d.
            ' It uses the same operator and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    f.chiffre3.Text = chiffre3g
                    f.chiffre4.Text = chiffre1d
                    f.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d
                    Else
                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g
                    End If
                    f.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's value chiffre4h with chiffre1b, again under the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    f.chiffre5.Text = chiffre4h
                    f.chiffre6.Text = chiffre1b
                    f.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                    Else
                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h
                    End If
                    f.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in every field, and its result box is disabled so
            ' it cannot be filled in.
            If trd1 = 0 Then
                f.chiffre3.Text = "/"
                f.chiffre4.Text = "/"
                f.resultat2.Text = "/"
                f.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f.chiffre5.Text = "/"
                f.chiffre6.Text = "/"
                f.resultat3.Text = "/"
                f.resultat3.Enabled = False
            End If

            ' With only the first row filled there is nothing to add up, so the total box is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                f.total.Text = "/"
                f.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operands of every filled row get the label
            ' nombrechiffre followed by " x". Blanked rows are left without it.
            If chiffremultiple = 1 Then
                f.m1.Text = nombrechiffre & " x"
                f.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f.m3.Text = nombrechiffre & " x"
                    f.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f.m5.Text = nombrechiffre & " x"
                    f.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when no right-side snap happened. The piece is matched
        ' against the slot 30 pixels to the left of a placed anchor, using the anchor's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                ' Example: anchor at Left 100, Top 200 and release at Left 62, Top
                                ' 208 give 62 - 70 = -8 and 208 - 200 = 8, both within ±10, so the
                                ' piece snaps to Left 70, Top 200.
                                couleur_triangle()
                                ' coordonnees du triangle deplace
                                If triangle36_1.Top - ctrl.Top <= 10 And triangle36_1.Top - ctrl.Top >= -10 And triangle36_1.Left - (ctrl.Left - 30) <= 10 And triangle36_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 3 or 4 accept the piece here, the same codes the first
                                    ' attempt requires of a right-hand neighbour.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_1.Top = ctrl.Top
                                        triangle36_1.Left = ctrl.Left - 30
                                        triangle36_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side snap.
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

            ' The second side now lies 30 pixels to the left of the piece. That neighbour's d edge
            ' must carry code 1 or 4, and a mismatch undoes the snap.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_1.Left - 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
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

            ' The lower-side check works as in the first attempt and also writes chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle36_1.Top + 53 = ctrl3.Top And triangle36_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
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

            ' Same overlap check as after the first attempt, so a left-side snap onto an occupied
            ' spot is also refused.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1" Then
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
            ' The form is filled as for the first attempt with the sides swapped. Row 1 pairs the
            ' anchor's chiffre2g with chiffre1d, and row 2 pairs the left neighbour's chiffre3d
            ' with chiffre1g.
            If trg2 = 1 Then
                ' appel du formulaire calculseul.vb et envoi des données
                Dim f As New calculseul
                f.Show()

                If operation = 1 Then
                    f.chiffre1.Text = chiffre2g
                    f.chiffre2.Text = chiffre1d
                    f.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        f.chiffre1.Text = chiffre2g
                        f.chiffre2.Text = chiffre1d
                    Else
                        f.chiffre1.Text = chiffre1d
                        f.chiffre2.Text = chiffre2g
                    End If
                    f.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f.chiffre1.Text = chiffre2g
                        f.chiffre2.Text = chiffre1d
                    Else
                        f.chiffre1.Text = chiffre1d
                        f.chiffre2.Text = chiffre2g
                    End If
                    f.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f.chiffre1.Text = chiffre2g
                        f.chiffre2.Text = chiffre1d
                    Else
                        f.chiffre1.Text = chiffre1d
                        f.chiffre2.Text = chiffre2g
                    End If
                    f.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                        f.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                        f.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = ":"
                    End If
                End If

                ' Blank rows, the total and the multiplier labels follow the same rules as in the
                ' first attempt, driven here by trd2 and trh2.
                If trd2 = 0 Then
                    f.chiffre3.Text = "/"
                    f.chiffre4.Text = "/"
                    f.resultat2.Text = "/"
                    f.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    f.chiffre5.Text = "/"
                    f.chiffre6.Text = "/"
                    f.resultat3.Text = "/"
                    f.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    f.total.Text = "/"
                    f.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    f.m1.Text = nombrechiffre & " x"
                    f.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f.m3.Text = nombrechiffre & " x"
                        f.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f.m5.Text = nombrechiffre & " x"
                        f.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third attempt, tried only when neither side snap happened. The piece is set on top of an
        ' anchor, 53 pixels above it at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' coordonnees du triangle deplace
                                If triangle36_1.Top - ctrl.Top + 53 <= 10 And triangle36_1.Top - ctrl.Top + 53 >= -10 And triangle36_1.Left - ctrl.Left <= 10 And triangle36_1.Left - ctrl.Left >= -10 Then
                                    ' The window test compared triangle36_1.Top with ctrl.Top -
                                    ' 53. Example: anchor Top 300 and release Top 250 give 250 -
                                    ' 300 + 53 = 3, inside the window, so the piece snaps to Top
                                    ' 247. The anchor's h edge must carry code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping puts the piece exactly 53 pixels above the
                                        ' anchor, the same vertical step the lower-side checks
                                        ' look for.
                                        triangle36_1.Top = ctrl.Top - 53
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

            ' Left neighbour of the stacked piece: a placed piece exactly 30 pixels to the left
            ' whose d edge carries code 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_1.Left - 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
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

            ' Right neighbour: a placed piece exactly 30 pixels to the right whose g edge carries
            ' code 3 or 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_1.Left + 30 = ctrl3.Left And triangle36_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' A match on this side sets the same trd3 flag as the
                                            ' left-side check, while its value goes into
                                            ' chiffre3g.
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
            ' Same overlap check again, now for the stacked position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And ctrl4.Name <> "triangle36_1" Then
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
            ' Row 1 pairs the anchor's value chiffre2h with this piece's chiffre1b, under the same
            ' operator and ordering rules.
            If trg3 = 1 Then
                ' appel du formulaire calculseul.vb et envoi des données

                Dim f As New calculseul
                f.Show()
                If operation = 1 Then
                    f.chiffre1.Text = chiffre2h
                    f.chiffre2.Text = chiffre1b
                    f.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        f.chiffre1.Text = chiffre2h
                        f.chiffre2.Text = chiffre1b
                    Else
                        f.chiffre1.Text = chiffre1b
                        f.chiffre2.Text = chiffre2h
                    End If
                    f.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f.chiffre1.Text = chiffre2h
                        f.chiffre2.Text = chiffre1b
                    Else
                        f.chiffre1.Text = chiffre1b
                        f.chiffre2.Text = chiffre2h
                    End If
                    f.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        f.chiffre1.Text = chiffre2h
                        f.chiffre2.Text = chiffre1b
                    Else
                        f.chiffre1.Text = chiffre1b
                        f.chiffre2.Text = chiffre2h
                    End If
                    f.signe1.Text = ":"
                End If

                ' Row 2 is built from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        f.chiffre3.Text = chiffre3d
                        f.chiffre4.Text = chiffre1g
                        f.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d
                            f.chiffre4.Text = chiffre1g
                        Else
                            f.chiffre3.Text = chiffre1g
                            f.chiffre4.Text = chiffre3d
                        End If
                        f.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b
                        f.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            f.chiffre5.Text = chiffre4h
                            f.chiffre6.Text = chiffre1b
                        Else
                            f.chiffre5.Text = chiffre1b
                            f.chiffre6.Text = chiffre4h
                        End If
                        f.signe3.Text = ":"
                    End If
                End If

                ' Blank rows, the total and the multiplier labels follow the earlier rules, driven
                ' by trd3 and trh3.
                If trd3 = 0 Then
                    f.chiffre3.Text = "/"
                    f.chiffre4.Text = "/"
                    f.resultat2.Text = "/"
                    f.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    f.chiffre5.Text = "/"
                    f.chiffre6.Text = "/"
                    f.resultat3.Text = "/"
                    f.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    f.total.Text = "/"
                    f.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    f.m1.Text = nombrechiffre & " x"
                    f.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f.m3.Text = nombrechiffre & " x"
                        f.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f.m5.Text = nombrechiffre & " x"
                        f.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The piece counter grows by one for any of the three snaps and is shown in the compteur
        ' control.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no snap at all, the piece goes back to triangle36_2's location.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
        End If
    End Sub
End Class
