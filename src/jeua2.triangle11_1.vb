' Handles the release of the draggable piece triangle11_1 on a form whose Panel1 holds pieces
' named "triangle<row>_<n>", where a disabled piece counts as already placed. On release the
' handler tries three anchor arrangements in turn. It snaps the piece 30 px left of, 30 px right
' of or 53 px above a placed piece when the drop falls within 10 px and the touching side passes
' the colour test, then looks for further neighbours at exact positions. Each colour test sets
' couleur1 and calls couleur_triangle before reading couleur, and each number is fetched by
' setting chiffre, calling chiffrage and reading chiffred, chiffreg or chiffreh. An accepted
' placement opens a calculseul form filled with up to three exercises built from the touching
' numbers and the shared setting operation, and bumps the counter shown in compteur; every
' rejection returns the piece to triangle11_2's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The handler runs in fixed phases for each arrangement: an anchor scan that may snap and
    ''' disable the piece, neighbour scans that run only once an anchor was accepted, an overlap
    ''' scan, then form creation. Each Exit Sub aborts everything after it, so a rejected neighbour
    ''' means no form and no counter increment even though an anchor was accepted. The second
    ''' arrangement runs only when the first found no anchor, and the third only when neither did.
    ''' </summary>
    Private Sub triangle11_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_1.MouseUpEvent
        ' Right-click swaps this piece for triangle11_2, whose Top and Left also serve below as
        ' the home position for every rejected drop. Execution does not continue into the placement
        ' checks after a right click.
        If e.button = 2 Then
            triangle11_1.Visible = False
            triangle11_2.Visible = True
            triangle11_2.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a release with any button other than 1 or 2 still
        ' runs all the placement checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These flags are not declared in this handler, so they keep their values from the
        ' previous drop; clearing them here stops a stale 1 from opening a form or bumping the
        ' counter. trg1, trg2 and trg3 mark an accepted anchor in the first, second and third
        ' arrangement, and the trd and trh flags mark the extra neighbours found for that
        ' arrangement.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece, used as one operand of each exercise: chiffre1g is paired
        ' with a neighbour's chiffred value, chiffre1d with a chiffreg value and chiffre1b with a
        ' chiffreh value. They must be set before the form-building blocks further down read them.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 5

        ' Builds every candidate name "triangle<a>_<b>" for a from 1 to 61 and b in 2, 4 and 6,
        ' then scans all of Panel1.Controls for it, so each name costs a full pass over the panel.
        ' This list never contains triangle11_1 itself, whose suffix is 1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' Loop through the controls collection of the panel
                For Each ctrl In Panel1.Controls
                    ' Check the name of the control
                    If ctrl.Name = triangle Then
                        ' Only a placed, disabled piece whose Top lies above socle1.Top minus one
                        ' piece height can act as an anchor. With socle1.Top at 500 and
                        ' triangle1_1.Height at 50, a piece at Top 460 is skipped and one at Top
                        ' 440 is considered. The neighbour scans further down do not apply this
                        ' limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the eight-character prefix "triangle", so
                            ' "triangle23_4" gives "23_4" and couleur1 becomes "coul23_4d".
                            ' couleur_triangle must be called after this assignment, because the
                            ' test below reads couleur after that call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' Accepts the drop when the piece lies within 10 px of the spot 30 px
                            ' right of the anchor at the same Top. For example, an anchor at Left
                            ' 200, Top 100 gives the target 230, 100. A drop at Left 238, Top 95
                            ' differs by 8 and -5 and matches, while Left 241 differs by 11 and is
                            ' passed over without a rejection.
                            If triangle11_1.Top - (ctrl.Top) <= 10 And triangle11_1.Top - (ctrl.Top) >= -10 And triangle11_1.Left - (ctrl.Left + 30) <= 10 And triangle11_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 1 and 4 are accepted here. Any other code
                                ' sends the piece home and ends the handler, even if an anchor
                                ' later in the scan would have matched.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre names the same side that just passed the colour
                                    ' test; the number chiffrage leaves in chiffred is saved in
                                    ' chiffre2d before any later chiffrage call changes it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping exactly onto the target lets the exact-equality
                                    ' neighbour tests below match. Disabling the piece marks it as
                                    ' placed in the same way the scans recognise other pieces. The
                                    ' scan keeps running after a match, so a later anchor that
                                    ' also passes would overwrite both the snap and chiffre2d.
                                    triangle11_1.Top = (ctrl.Top)
                                    triangle11_1.Left = (ctrl.Left + 30)
                                    triangle11_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection: the piece returns to triangle11_2's position, and
                                    ' Exit Sub skips the neighbour scans, the form and the
                                    ' counter.
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        If trg1 = 1 Then 'triangles droit libre sur gauche non libre
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    ' The extra-neighbour scans compare exact positions rather than using the 10
                    ' px window, because the piece has already been snapped. This one looks for a
                    ' placed piece whose Left is 30 px greater at the same Top and tests that
                    ' piece's side with suffix "g".
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    ' Loop through the controls collection of the panel
                    For Each ctrl2 In Panel1.Controls

                        ' Check the name of the control
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' With the piece snapped to Left 230, Top 100, only a placed piece
                                ' at exactly Left 260, Top 100 qualifies; one at Left 261 is not
                                ' treated as a neighbour.
                                If triangle11_1.Left + 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
                                    ' Accepts colour codes 3 or 4. Otherwise the piece goes home
                                    ' and is re-enabled, which undoes the snap made by the anchor
                                    ' scan, and the handler ends before any form appears.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' exercise row, and setting trd1 to 1 is what makes that
                                        ' row get filled in instead of shown as "/".
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        triangle11_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then '3e triangle sur droit non libre
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        ' Check the name of the control
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' The piece directly below has a Top exactly 53 px greater and the
                                ' same Left, and its side with suffix "h" must carry colour 2 or
                                ' 4. With the piece at Top 100, Left 230, only a placed piece at
                                ' Top 153, Left 230 counts.
                                If triangle11_1.Top + 53 = ctrl3.Top And triangle11_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third exercise row together with
                                        ' chiffre1b, and trh1 = 1 turns that row on.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        triangle11_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' Overlap check over the odd-suffix names triangle<h>_1, _3 and _5. If a placed piece sits
        ' at exactly the same Top and Left, the drop is undone. The check runs whether or not an
        ' anchor was accepted.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    ' Check the name of the control
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle11_1 ends in _1, so it is in
                            ' this list, and once snapped it is itself disabled at its own
                            ' position. Without the test, every accepted placement would be
                            ' rejected here.
                            If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
                                ' Re-enables the piece so it can be dragged again and sends it
                                ' home; Exit Sub then skips the form and the counter.
                                triangle11_1.Enabled = True
                                triangle11_1.Top = triangle11_2.Top
                                triangle11_1.Left = triangle11_2.Left
                                triangle11_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only after the neighbour scans and the overlap check have run without
        ' an Exit Sub.
        If trg1 = 1 Then 'crée page et code page
            ' A new calculseul window is created and shown for each accepted drop in this
            ' arrangement.
            Dim calcul102 As New calculseul
            calcul102.Show()

            ' operation selects the exercise type for every row: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division, each with its own sign text. Any other value leaves a
            ' row's operand and sign labels as calculseul created them.
            If operation = 1 Then
                calcul102.chiffre1.Text = chiffre2d
                calcul102.chiffre2.Text = chiffre1g
                calcul102.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first. If chiffre2d holds
                ' 3, the row reads 3 - 1; if it holds 0, the row reads 1 - 0. When the two are
                ' equal the Else branch puts chiffre1g first, which gives the same text.
                If chiffre2d > chiffre1g Then
                    calcul102.chiffre1.Text = chiffre2d
                    calcul102.chiffre2.Text = chiffre1g
                Else
                    calcul102.chiffre1.Text = chiffre1g
                    calcul102.chiffre2.Text = chiffre2d
                End If
                calcul102.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer, and Int(2 * Rnd() + 1) yields only
                ' 1 or 2 because Rnd stays below 1. Rnd 0.3 gives 1.6, so mul is 1 and the
                ' neighbour's number goes first; Rnd 0.7 gives 2.4, so mul is 2 and the order is
                ' swapped.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul102.chiffre1.Text = chiffre2d
                    calcul102.chiffre2.Text = chiffre1g
                Else
                    calcul102.chiffre1.Text = chiffre1g
                    calcul102.chiffre2.Text = chiffre2d
                End If
                calcul102.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction; if chiffre2d holds 6,
                ' the row reads 6 : 1.
                If chiffre2d > chiffre1g Then
                    calcul102.chiffre1.Text = chiffre2d
                    calcul102.chiffre2.Text = chiffre1g
                Else
                    calcul102.chiffre1.Text = chiffre1g
                    calcul102.chiffre2.Text = chiffre2d
                End If
                calcul102.signe1.Text = ":"
            End If

            ' The second row appears only when a right-hand neighbour was accepted; it pairs
            ' chiffre3g with this piece's chiffre1d under the same four rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul102.chiffre3.Text = chiffre3g
                    calcul102.chiffre4.Text = chiffre1d
                    calcul102.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul102.chiffre3.Text = chiffre3g
                        calcul102.chiffre4.Text = chiffre1d
                    Else
                        calcul102.chiffre3.Text = chiffre1d
                        calcul102.chiffre4.Text = chiffre3g
                    End If
                    calcul102.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row calls Randomize and draws again, so each row's
                    ' operand order is chosen separately.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul102.chiffre3.Text = chiffre3g
                        calcul102.chiffre4.Text = chiffre1d
                    Else
                        calcul102.chiffre3.Text = chiffre1d
                        calcul102.chiffre4.Text = chiffre3g
                    End If
                    calcul102.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul102.chiffre3.Text = chiffre3g
                        calcul102.chiffre4.Text = chiffre1d
                    Else
                        calcul102.chiffre3.Text = chiffre1d
                        calcul102.chiffre4.Text = chiffre3g
                    End If
                    calcul102.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b under the same
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul102.chiffre5.Text = chiffre4h
                    calcul102.chiffre6.Text = chiffre1b
                    calcul102.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul102.chiffre5.Text = chiffre4h
                        calcul102.chiffre6.Text = chiffre1b
                    Else
                        calcul102.chiffre5.Text = chiffre1b
                        calcul102.chiffre6.Text = chiffre4h
                    End If
                    calcul102.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul102.chiffre5.Text = chiffre4h
                        calcul102.chiffre6.Text = chiffre1b
                    Else
                        calcul102.chiffre5.Text = chiffre1b
                        calcul102.chiffre6.Text = chiffre4h
                    End If
                    calcul102.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul102.chiffre5.Text = chiffre4h
                        calcul102.chiffre6.Text = chiffre1b
                    Else
                        calcul102.chiffre5.Text = chiffre1b
                        calcul102.chiffre6.Text = chiffre4h
                    End If
                    calcul102.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operands and in the result box, and the
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul102.chiffre3.Text = "/"
                calcul102.chiffre4.Text = "/"
                calcul102.resultat2.Text = "/"
                calcul102.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul102.chiffre5.Text = "/"
                calcul102.chiffre6.Text = "/"
                calcul102.resultat3.Text = "/"
                calcul102.resultat3.Enabled = False
            End If

            ' When only the first row is present, the total box is also set to "/" and disabled; a
            ' single extra row is enough to keep it active.
            If trd1 = 0 And trh1 = 0 Then
                calcul102.total.Text = "/"
                calcul102.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's labels get nombrechiffre followed by "
            ' x", so a value of 3 shows "3 x". Rows shown as "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                calcul102.m1.Text = nombrechiffre & " x"
                calcul102.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul102.m3.Text = nombrechiffre & " x"
                    calcul102.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul102.m5.Text = nombrechiffre & " x"
                    calcul102.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second arrangement, reached only when the first accepted no anchor: the piece sits 30 px
        ' to the left of a placed piece, and that piece's side with suffix "g" must carry colour 3
        ' or 4.
        If trg1 = 0 Then 'si droit sur 5 et pas 6
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    ' Loop through the controls collection of the panel
                    For Each ctrl In Panel1.Controls
                        ' Check the name of the control
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The target is 30 px left of the anchor at the same Top. An
                                ' anchor at Left 200, Top 100 gives 170, 100, so a drop at Left
                                ' 163, Top 104 differs by -7 and 4 and matches.
                                If triangle11_1.Top - ctrl.Top <= 10 And triangle11_1.Top - ctrl.Top >= -10 And triangle11_1.Left - (ctrl.Left - 30) <= 10 And triangle11_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle11_1.Top = (ctrl.Top)
                                        ' As in the first arrangement, the piece is snapped and
                                        ' disabled. gauche = 1 is set only in this arrangement and
                                        ' is not read anywhere in this handler.
                                        triangle11_1.Left = ctrl.Left - 30
                                        triangle11_1.Enabled = False
                                        trg2 = 1 'triangle gauche sur 5 ?
                                        gauche = 1
                                    Else
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The extra left-hand neighbour must sit exactly 30 px further left at the same Top,
            ' with its "d" side coloured 1 or 4; its number chiffre3d pairs with chiffre1g in row
            ' two.
            If trg2 = 1 Then 'triangles droit libre sur gauche non libre
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        ' Loop through the controls collection of the panel
                        For Each ctrl2 In Panel1.Controls
                            ' Check the name of the control
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_1.Left - 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A failed colour test re-enables the piece and sends
                                            ' it home, undoing the snap made by the anchor scan.
                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then '3e triangle sur droit non libre
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            ' Check the name of the control
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    ' The lower-neighbour test is the same as in the first
                                    ' arrangement: exactly Top + 53 and the same Left, colour 2 or
                                    ' 4, with the number stored in chiffre4h.
                                    If triangle11_1.Top + 53 = ctrl3.Top And triangle11_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        ' Check the name of the control
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Same overlap check as before; the name test again keeps the
                                ' snapped, disabled triangle11_1 from matching itself.
                                If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
                                    triangle11_1.Enabled = True
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left
                                    triangle11_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the second arrangement: row one pairs the right-hand anchor's chiffre2g
            ' with chiffre1d, row two pairs the left neighbour's chiffre3d with chiffre1g, and row
            ' three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then 'crée page et code page

                Dim calcul103 As New calculseul
                calcul103.Show()


                If operation = 1 Then
                    calcul103.chiffre1.Text = chiffre2g
                    calcul103.chiffre2.Text = chiffre1d
                    calcul103.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' If chiffre2g holds 2, it does not compare greater than chiffre1d's 8, so the
                    ' row reads 8 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul103.chiffre1.Text = chiffre2g
                        calcul103.chiffre2.Text = chiffre1d
                    Else
                        calcul103.chiffre1.Text = chiffre1d
                        calcul103.chiffre2.Text = chiffre2g
                    End If
                    calcul103.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul103.chiffre1.Text = chiffre2g
                        calcul103.chiffre2.Text = chiffre1d
                    Else
                        calcul103.chiffre1.Text = chiffre1d
                        calcul103.chiffre2.Text = chiffre2g
                    End If
                    calcul103.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul103.chiffre1.Text = chiffre2g
                        calcul103.chiffre2.Text = chiffre1d
                    Else
                        calcul103.chiffre1.Text = chiffre1d
                        calcul103.chiffre2.Text = chiffre2g
                    End If
                    calcul103.signe1.Text = ":"
                End If

                ' Row two is filled only when trd2 was set by the left-neighbour scan.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul103.chiffre3.Text = chiffre3d
                        calcul103.chiffre4.Text = chiffre1g
                        calcul103.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul103.chiffre3.Text = chiffre3d
                            calcul103.chiffre4.Text = chiffre1g
                        Else
                            calcul103.chiffre3.Text = chiffre1g
                            calcul103.chiffre4.Text = chiffre3d
                        End If
                        calcul103.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul103.chiffre3.Text = chiffre3d
                            calcul103.chiffre4.Text = chiffre1g
                        Else
                            calcul103.chiffre3.Text = chiffre1g
                            calcul103.chiffre4.Text = chiffre3d
                        End If
                        calcul103.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul103.chiffre3.Text = chiffre3d
                            calcul103.chiffre4.Text = chiffre1g
                        Else
                            calcul103.chiffre3.Text = chiffre1g
                            calcul103.chiffre4.Text = chiffre3d
                        End If
                        calcul103.signe2.Text = ":"
                    End If

                End If

                ' Row three is filled only when trh2 was set by the lower-neighbour scan.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul103.chiffre5.Text = chiffre4h
                        calcul103.chiffre6.Text = chiffre1b
                        calcul103.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul103.chiffre5.Text = chiffre4h
                            calcul103.chiffre6.Text = chiffre1b
                        Else
                            calcul103.chiffre5.Text = chiffre1b
                            calcul103.chiffre6.Text = chiffre4h
                        End If
                        calcul103.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul103.chiffre5.Text = chiffre4h
                            calcul103.chiffre6.Text = chiffre1b
                        Else
                            calcul103.chiffre5.Text = chiffre1b
                            calcul103.chiffre6.Text = chiffre4h
                        End If
                        calcul103.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul103.chiffre5.Text = chiffre4h
                            calcul103.chiffre6.Text = chiffre1b
                        Else
                            calcul103.chiffre5.Text = chiffre1b
                            calcul103.chiffre6.Text = chiffre4h
                        End If
                        calcul103.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and disabled the same way as in the first
                ' arrangement.
                If trd2 = 0 Then
                    calcul103.chiffre3.Text = "/"
                    calcul103.chiffre4.Text = "/"
                    calcul103.resultat2.Text = "/"
                    calcul103.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul103.chiffre5.Text = "/"
                    calcul103.chiffre6.Text = "/"
                    calcul103.resultat3.Text = "/"
                    calcul103.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul103.total.Text = "/"
                    calcul103.total.Enabled = False
                End If

                ' The same label prefix as in the first arrangement, applied only to rows that
                ' were filled.
                If chiffremultiple = 1 Then
                    calcul103.m1.Text = nombrechiffre & " x"
                    calcul103.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul103.m3.Text = nombrechiffre & " x"
                        calcul103.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul103.m5.Text = nombrechiffre & " x"
                        calcul103.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' Third arrangement, reached only when neither side anchor was accepted: the piece sits 53
        ' px above a placed piece, and that piece's side with suffix "h" must carry colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then 'si rien ni sur 5 ni 6 pour G et D

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    ' Loop through the controls collection of the panel
                    For Each ctrl In Panel1.Controls
                        ' Check the name of the control
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Take an anchor at Top 300, Left 200 and a drop at Top 240, Left
                                ' 205. This gives 240 - 300 + 53 = -7 and a horizontal gap of 5,
                                ' both within 10, so the piece snaps to Top 247, Left 200.
                                If triangle11_1.Top - ctrl.Top + 53 <= 10 And triangle11_1.Top - ctrl.Top + 53 >= -10 And triangle11_1.Left - ctrl.Left <= 10 And triangle11_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle11_1.Top = (ctrl.Top - 53)
                                        triangle11_1.Left = ctrl.Left
                                        ' Disabling marks the piece as placed, and trg3 = 1 then
                                        ' drives the neighbour scans and the form below.
                                        triangle11_1.Enabled = False
                                        trg3 = 1 'triangle gauche sur 6 ?
                                    Else
                                        triangle11_1.Top = triangle11_2.Top
                                        triangle11_1.Left = triangle11_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left-hand neighbour must sit at exactly Left - 30 and the same Top, with its "d"
            ' side coloured 1 or 4; its chiffre3d pairs with chiffre1g in row two.
            If trg3 = 1 Then 'triangles gauche libre sur droit non libre
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        ' Loop through the controls collection of the panel
                        For Each ctrl2 In Panel1.Controls

                            ' Check the name of the control
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle11_1.Left - 30 = ctrl2.Left And triangle11_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            If trg3 = 1 Then '3e triangle sur gauche non libre
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            ' Check the name of the control
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle11_1.Left + 30 = ctrl3.Left And triangle11_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle11_1.Top = triangle11_2.Top
                                            triangle11_1.Left = triangle11_2.Left
                                            triangle11_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Overlap check as in the other arrangements, run after the neighbour scans and before
            ' the form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        ' Check the name of the control
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_1.Top = ctrl4.Top And triangle11_1.Left = ctrl4.Left And ctrl4.Name <> "triangle11_1" Then
                                    triangle11_1.Enabled = True
                                    triangle11_1.Top = triangle11_2.Top
                                    triangle11_1.Left = triangle11_2.Left
                                    triangle11_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the lower anchor's chiffre2h with this piece's chiffre1b, using the
            ' same operation rules as the other forms.
            If trg3 = 1 Then 'crée page et code page
                Dim calcul104 As New calculseul
                calcul104.Show()

                If operation = 1 Then
                    calcul104.chiffre1.Text = chiffre2h
                    calcul104.chiffre2.Text = chiffre1b
                    calcul104.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul104.chiffre1.Text = chiffre2h
                        calcul104.chiffre2.Text = chiffre1b
                    Else
                        calcul104.chiffre1.Text = chiffre1b
                        calcul104.chiffre2.Text = chiffre2h
                    End If
                    calcul104.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' As elsewhere, the draw gives 1 or 2, and 2 puts chiffre1b first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul104.chiffre1.Text = chiffre2h
                        calcul104.chiffre2.Text = chiffre1b
                    Else
                        calcul104.chiffre1.Text = chiffre1b
                        calcul104.chiffre2.Text = chiffre2h
                    End If
                    calcul104.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul104.chiffre1.Text = chiffre2h
                        calcul104.chiffre2.Text = chiffre1b
                    Else
                        calcul104.chiffre1.Text = chiffre1b
                        calcul104.chiffre2.Text = chiffre2h
                    End If
                    calcul104.signe1.Text = ":"
                End If

                ' Row two pairs chiffre3d with chiffre1g and is filled only when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul104.chiffre3.Text = chiffre3d
                        calcul104.chiffre4.Text = chiffre1g
                        calcul104.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul104.chiffre3.Text = chiffre3d
                            calcul104.chiffre4.Text = chiffre1g
                        Else
                            calcul104.chiffre3.Text = chiffre1g
                            calcul104.chiffre4.Text = chiffre3d
                        End If
                        calcul104.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul104.chiffre3.Text = chiffre3d
                            calcul104.chiffre4.Text = chiffre1g
                        Else
                            calcul104.chiffre3.Text = chiffre1g
                            calcul104.chiffre4.Text = chiffre3d
                        End If
                        calcul104.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul104.chiffre3.Text = chiffre3d
                            calcul104.chiffre4.Text = chiffre1g
                        Else
                            calcul104.chiffre3.Text = chiffre1g
                            calcul104.chiffre4.Text = chiffre3d
                        End If
                        calcul104.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul104.chiffre5.Text = chiffre4h
                        calcul104.chiffre6.Text = chiffre1b
                        calcul104.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul104.chiffre5.Text = chiffre4h
                            calcul104.chiffre6.Text = chiffre1b
                        Else
                            calcul104.chiffre5.Text = chiffre1b
                            calcul104.chiffre6.Text = chiffre4h
                        End If
                        calcul104.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul104.chiffre5.Text = chiffre4h
                            calcul104.chiffre6.Text = chiffre1b
                        Else
                            calcul104.chiffre5.Text = chiffre1b
                            calcul104.chiffre6.Text = chiffre4h
                        End If
                        calcul104.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul104.chiffre5.Text = chiffre4h
                            calcul104.chiffre6.Text = chiffre1b
                        Else
                            calcul104.chiffre5.Text = chiffre1b
                            calcul104.chiffre6.Text = chiffre4h
                        End If
                        calcul104.signe3.Text = ":"
                    End If

                End If

                ' Rows without a neighbour are blanked with "/" and their result boxes disabled.
                If trd3 = 0 Then
                    calcul104.chiffre3.Text = "/"
                    calcul104.chiffre4.Text = "/"
                    calcul104.resultat2.Text = "/"
                    calcul104.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul104.chiffre5.Text = "/"
                    calcul104.chiffre6.Text = "/"
                    calcul104.resultat3.Text = "/"
                    calcul104.resultat3.Enabled = False
                End If

                ' The total box stays active only when at least one extra row was filled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul104.total.Text = "/"
                    calcul104.total.Enabled = False
                End If
                ' When chiffremultiple is 1, filled rows get the nombrechiffre prefix as in the
                ' other arrangements.
                If chiffremultiple = 1 Then
                    calcul104.m1.Text = nombrechiffre & " x"
                    calcul104.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul104.m3.Text = nombrechiffre & " x"
                        calcul104.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul104.m5.Text = nombrechiffre & " x"
                        calcul104.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises once per accepted drop, whichever arrangement succeeded; drops that
        ' ended earlier through Exit Sub never get here. compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No arrangement found an anchor within 10 px, so the piece goes back to triangle11_2's
        ' position. It was never disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_1.Top = triangle11_2.Top
            triangle11_1.Left = triangle11_2.Left
        End If

    End Sub

End Class
