' Handles the release of the draggable piece triangle55_1 on Panel1. A right-button release swaps
' it for triangle55_2; any other release tries to snap it beside a disabled (placed) piece and
' then opens a calculseul form built from the touching sides. Three placements are tried in order:
' to the right of a piece, to its left, then above it. Only the first that snaps runs, and each
' one then probes the other touching positions. Neighbour codes pass through shared fields
' (couleur1 to couleur via couleur_triangle, chiffre to chiffreg/chiffred/chiffreh via chiffrage),
' so each call must come after its input field is set. A rejected contact or an occupied cell
' sends the piece back to triangle55_2's position.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle55_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_1.MouseUpEvent
        ' Right button swaps to triangle55_2. A right release does not run the placement checks
        ' below.
        If e.button = 2 Then
            triangle55_1.Visible = False
            triangle55_2.Visible = True
            triangle55_2.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then
            ' Only button 1 clears _mouseDown; a release with any other button except 2 still goes
            ' through all the placement checks below.
            _mouseDown = False
        End If
        ' The nine flags record which contacts matched on this release: trg1/trd1/trh1 for the
        ' right-of placement, trg2/trd2/trh2 for the left-of placement and trg3/trd3/trh3 for the
        ' above placement. They must start at 0 because the later branches and the counter update
        ' at the end test them for 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the side values of this piece. chiffre1g is paired with a piece on its left,
        ' chiffre1d with a piece on its right and chiffre1b with the piece below it, as operands
        ' on the exercise form.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 5

        ' Right-of placement. Each name triangle1_2 to triangle61_6 with suffix 2, 4 or 6 is
        ' looked up, so odd-suffixed controls, triangle55_1 included, are never anchors here. Each
        ' name triggers a full scan of Panel1.Controls, so 183 names are compared against every
        ' control on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. An anchor must also lie
                        ' higher than one triangle height above socle1: with socle1.Top 400 and
                        ' triangle1_1.Height 50, only a Top below 350 qualifies. The secondary
                        ' contact checks further on do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter prefix "triangle", so
                            ' "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d". The
                            ' suffix d picks the anchor's right side, which is the side this piece
                            ' would touch.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called only after couleur1 is set, and the tests
                            ' below read its outcome from couleur.
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' anchor at the same Top. Example: an anchor at Left 200, Top 100 and
                            ' the piece at Left 236, Top 93 give 236-230 = 6 and 93-100 = -7. Both
                            ' are inside, so the piece snaps to Left 230, Top 100.
                            If triangle55_1.Top - ctrl.Top <= 10 And triangle55_1.Top - ctrl.Top >= -10 And triangle55_1.Left - (ctrl.Left + 30) <= 10 And triangle55_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any code from 1 to 4 accepts a contact on a right side. Any
                                ' other value means the piece is close but may not join, so it is
                                ' sent back.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called after chiffre is set, and its result is
                                    ' taken from chiffred. It is kept in chiffre2d so the value
                                    ' survives the further chiffrage calls below.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle55_1.Top = ctrl.Top
                                    triangle55_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the state
                                    ' every scan tests for in other pieces. The loop is not left
                                    ' after a match, so a later anchor in scan order that also
                                    ' falls in the window can move the piece again and overwrite
                                    ' chiffre2d.
                                    triangle55_1.Enabled = False
                                    trg1 = 1


                                Else
                                    ' A rejected contact puts the piece where triangle55_2 sits
                                    ' and ends the handler with trg1 still 0. No exercise form
                                    ' opens and the counter is unchanged.
                                    triangle55_1.Top = triangle55_2.Top
                                    triangle55_1.Left = triangle55_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' This is the second contact for the right-of placement: a placed piece exactly 30 pixels
        ' further right at the same Top touches this piece's right side. Exact equality works
        ' because the anchor step snapped the coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The suffix g selects that neighbour's left side, the one facing
                                ' this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle55_1.Left + 30 = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
                                    ' Only codes 3 and 4 accept a contact on a left side, whereas
                                    ' right sides accept 1 to 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Rejection also re-enables the piece, undoing the Enabled
                                        ' = False set when it snapped, so it can be dragged again.
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left
                                        triangle55_1.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' This is the third contact: a placed piece exactly 53 pixels lower at the same Left lies
        ' under this piece. Its top side (suffix h) must have code 2 or 4 to count.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle55_1.Top + 53 = ctrl3.Top And triangle55_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h holds the lower neighbour's value for row 3 of
                                        ' the form.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left

                                        triangle55_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' This is the occupancy check over the pieces with suffix 1, 3 or 5. If a placed one sits
        ' at exactly this piece's position, the drop is undone. It runs after the contact checks,
        ' so flags may already be set, but the Exit Sub stops the form from opening.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle55_1 from matching itself: it belongs to
                            ' this odd-suffixed set and is disabled once snapped, so it would
                            ' always match its own position.
                            Dim x As Boolean = triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle55_1"
                            If x Then

                                triangle55_1.Enabled = True
                                triangle55_1.Top = triangle55_2.Top
                                triangle55_1.Left = triangle55_2.Left
                                triangle55_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A snapped anchor opens a new calculseul form. Row 1 always pairs the anchor's right
        ' value chiffre2d with this piece's left value chiffre1g, under the sign chosen by the
        ' shared field operation.
        If trg1 = 1 Then
            Dim newfrm1 As calculseul = New calculseul
            newfrm1.Show()

            If operation = 1 Then

                newfrm1.chiffre1.Text = chiffre2d
                newfrm1.chiffre2.Text = chiffre1g
                newfrm1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater is shown first: chiffre2d 7
                ' and chiffre1g 1 give 7 - 1. On a tie, chiffre1g goes first, which shows the same
                ' two numbers.
                If chiffre2d > chiffre1g Then
                    newfrm1.chiffre1.Text = chiffre2d
                    newfrm1.chiffre2.Text = chiffre1g
                Else
                    newfrm1.chiffre1.Text = chiffre1g
                    newfrm1.chiffre2.Text = chiffre2d
                End If
                newfrm1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer and Rnd returns a value in [0,1), so
                ' Int(2 * Rnd() + 1) is 1 or 2. Rnd 0.3 gives Int(1.6) = 1 and Rnd 0.8 gives
                ' Int(2.6) = 2. This picks which factor is printed first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    newfrm1.chiffre1.Text = chiffre2d
                    newfrm1.chiffre2.Text = chiffre1g
                Else
                    newfrm1.chiffre1.Text = chiffre1g
                    newfrm1.chiffre2.Text = chiffre2d
                End If
                newfrm1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division is shown with ":" and uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    newfrm1.chiffre1.Text = chiffre2d
                    newfrm1.chiffre2.Text = chiffre1g
                Else
                    newfrm1.chiffre1.Text = chiffre1g
                    newfrm1.chiffre2.Text = chiffre2d
                End If
                newfrm1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand contact matched. It pairs that neighbour's
            ' left value chiffre3g with this piece's right value chiffre1d, using the same
            ' operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    newfrm1.chiffre3.Text = chiffre3g
                    newfrm1.chiffre4.Text = chiffre1d
                    newfrm1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        newfrm1.chiffre3.Text = chiffre3g
                        newfrm1.chiffre4.Text = chiffre1d
                    Else
                        newfrm1.chiffre3.Text = chiffre1d
                        newfrm1.chiffre4.Text = chiffre3g
                    End If
                    newfrm1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newfrm1.chiffre3.Text = chiffre3g
                        newfrm1.chiffre4.Text = chiffre1d
                    Else
                        newfrm1.chiffre3.Text = chiffre1d
                        newfrm1.chiffre4.Text = chiffre3g
                    End If
                    newfrm1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        newfrm1.chiffre3.Text = chiffre3g
                        newfrm1.chiffre4.Text = chiffre1d
                    Else
                        newfrm1.chiffre3.Text = chiffre1d
                        newfrm1.chiffre4.Text = chiffre3g
                    End If
                    newfrm1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the piece below matched. It pairs that piece's top value
            ' chiffre4h with this piece's bottom value chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then

                    newfrm1.chiffre5.Text = chiffre4h
                    newfrm1.chiffre6.Text = chiffre1b
                    newfrm1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        newfrm1.chiffre5.Text = chiffre4h
                        newfrm1.chiffre6.Text = chiffre1b
                    Else
                        newfrm1.chiffre5.Text = chiffre1b
                        newfrm1.chiffre6.Text = chiffre4h
                    End If
                    newfrm1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newfrm1.chiffre5.Text = chiffre4h
                        newfrm1.chiffre6.Text = chiffre1b
                    Else
                        newfrm1.chiffre5.Text = chiffre1b
                        newfrm1.chiffre6.Text = chiffre4h
                    End If
                    newfrm1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        newfrm1.chiffre5.Text = chiffre4h
                        newfrm1.chiffre6.Text = chiffre1b
                    Else
                        newfrm1.chiffre5.Text = chiffre1b
                        newfrm1.chiffre6.Text = chiffre4h
                    End If
                    newfrm1.signe3.Text = ":"
                End If
            End If
            ' A row without a contact shows "/" in every box and its answer box is disabled, so it
            ' cannot be filled in.
            If trd1 = 0 Then
                newfrm1.chiffre3.Text = "/"
                newfrm1.chiffre4.Text = "/"
                newfrm1.resultat2.Text = "/"
                newfrm1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                newfrm1.chiffre5.Text = "/"
                newfrm1.chiffre6.Text = "/"
                newfrm1.resultat3.Text = "/"
                newfrm1.resultat3.Enabled = False
            End If
            ' When neither extra row applies, the total box is disabled as well, leaving only row
            ' 1 to answer.
            If trd1 = 0 And trh1 = 0 Then
                newfrm1.total.Text = "/"
                newfrm1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" labels each operand of the
            ' rows in use. Row 1 always gets these labels, and rows 2 and 3 only with their flags.
            If chiffremultiple = 1 Then
                newfrm1.m1.Text = nombrechiffre & " x"
                newfrm1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    newfrm1.m3.Text = nombrechiffre & " x"
                    newfrm1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    newfrm1.m5.Text = nombrechiffre & " x"
                    newfrm1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        ' Left-of placement, tried only when no right-of anchor snapped. The target is 30 pixels
        ' left of a placed piece, whose left side (g) must have code 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 300, Top 100 and the piece at Left
                                ' 266, Top 108 give 266-270 = -4 and 8. Both are within ±10, so
                                ' the piece snaps to Left 270, Top 100.
                                If triangle55_1.Top - ctrl.Top <= 10 And triangle55_1.Top - ctrl.Top >= -10 And triangle55_1.Left - (ctrl.Left - 30) <= 10 And triangle55_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_1.Top = ctrl.Top
                                        triangle55_1.Left = ctrl.Left - 30
                                        triangle55_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and this handler
                                        ' never resets it.
                                        gauche = 1


                                    Else
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' The second contact here is a placed piece exactly 30 pixels to the left. Its right
            ' side (d) accepts codes 1 to 4, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle55_1.Left - 30 = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_1.Top = triangle55_2.Top
                                            triangle55_1.Left = triangle55_2.Left
                                            triangle55_1.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' The piece below is checked just as in the right-of placement, again writing
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle55_1.Top + 53 = ctrl3.Top And triangle55_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle55_1.Top = triangle55_2.Top
                                            triangle55_1.Left = triangle55_2.Left

                                            triangle55_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The occupancy check is repeated because the piece may only now have been moved, by
            ' the left-of snap just above.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle55_1" Then
                                    triangle55_1.Enabled = True
                                    triangle55_1.Top = triangle55_2.Top
                                    triangle55_1.Left = triangle55_2.Left
                                    triangle55_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 of this form pairs the anchor's left value chiffre2g with this piece's right
            ' value chiffre1d, since here the anchor lies to the right.
            If trg2 = 1 Then
                Dim newfrm2 As calculseul = New calculseul
                newfrm2.Show()

                If operation = 1 Then

                    newfrm2.chiffre1.Text = chiffre2g
                    newfrm2.chiffre2.Text = chiffre1d
                    newfrm2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        newfrm2.chiffre1.Text = chiffre2g
                        newfrm2.chiffre2.Text = chiffre1d
                    Else
                        newfrm2.chiffre1.Text = chiffre1d
                        newfrm2.chiffre2.Text = chiffre2g
                    End If
                    newfrm2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newfrm2.chiffre1.Text = chiffre2g
                        newfrm2.chiffre2.Text = chiffre1d
                    Else
                        newfrm2.chiffre1.Text = chiffre1d
                        newfrm2.chiffre2.Text = chiffre2g
                    End If
                    newfrm2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        newfrm2.chiffre1.Text = chiffre2g
                        newfrm2.chiffre2.Text = chiffre1d
                    Else
                        newfrm2.chiffre1.Text = chiffre1d
                        newfrm2.chiffre2.Text = chiffre2g
                    End If
                    newfrm2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's right value chiffre3d with this piece's left
                ' value chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        newfrm2.chiffre3.Text = chiffre3d
                        newfrm2.chiffre4.Text = chiffre1g
                        newfrm2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            newfrm2.chiffre3.Text = chiffre3d
                            newfrm2.chiffre4.Text = chiffre1g
                        Else
                            newfrm2.chiffre3.Text = chiffre1g
                            newfrm2.chiffre4.Text = chiffre3d
                        End If
                        newfrm2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newfrm2.chiffre3.Text = chiffre3d
                            newfrm2.chiffre4.Text = chiffre1g
                        Else
                            newfrm2.chiffre3.Text = chiffre1g
                            newfrm2.chiffre4.Text = chiffre3d
                        End If
                        newfrm2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            newfrm2.chiffre3.Text = chiffre3d
                            newfrm2.chiffre4.Text = chiffre1g
                        Else
                            newfrm2.chiffre3.Text = chiffre1g
                            newfrm2.chiffre4.Text = chiffre3d
                        End If
                        newfrm2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then

                        newfrm2.chiffre5.Text = chiffre4h
                        newfrm2.chiffre6.Text = chiffre1b
                        newfrm2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            newfrm2.chiffre5.Text = chiffre4h
                            newfrm2.chiffre6.Text = chiffre1b
                        Else
                            newfrm2.chiffre5.Text = chiffre1b
                            newfrm2.chiffre6.Text = chiffre4h
                        End If
                        newfrm2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newfrm2.chiffre5.Text = chiffre4h
                            newfrm2.chiffre6.Text = chiffre1b
                        Else
                            newfrm2.chiffre5.Text = chiffre1b
                            newfrm2.chiffre6.Text = chiffre4h
                        End If
                        newfrm2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            newfrm2.chiffre5.Text = chiffre4h
                            newfrm2.chiffre6.Text = chiffre1b
                        Else
                            newfrm2.chiffre5.Text = chiffre1b
                            newfrm2.chiffre6.Text = chiffre4h
                        End If
                        newfrm2.signe3.Text = ":"
                    End If
                End If
                ' The "/" filling and the disabling of boxes follow the same rules as the first
                ' form, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    newfrm2.chiffre3.Text = "/"
                    newfrm2.chiffre4.Text = "/"
                    newfrm2.resultat2.Text = "/"
                    newfrm2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    newfrm2.chiffre5.Text = "/"
                    newfrm2.chiffre6.Text = "/"
                    newfrm2.resultat3.Text = "/"
                    newfrm2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    newfrm2.total.Text = "/"
                    newfrm2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    newfrm2.m1.Text = nombrechiffre & " x"
                    newfrm2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        newfrm2.m3.Text = nombrechiffre & " x"
                        newfrm2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        newfrm2.m5.Text = nombrechiffre & " x"
                        newfrm2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Above placement, tried only when neither side placement snapped. The piece is aimed 53
        ' pixels above a placed piece at the same Left, touching that piece's top side (h), which
        ' must have code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' triangle55_1.Top - ctrl.Top + 53 is the offset from the target
                                ' Top ctrl.Top - 53. Example: an anchor at Top 300, Left 150 and
                                ' the piece at Top 250, Left 145 give 3 and -5, so the piece snaps
                                ' to Top 247, Left 150.
                                If triangle55_1.Top - ctrl.Top + 53 <= 10 And triangle55_1.Top - ctrl.Top + 53 >= -10 And triangle55_1.Left - ctrl.Left <= 10 And triangle55_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle55_1.Top = ctrl.Top - 53
                                        triangle55_1.Left = ctrl.Left
                                        triangle55_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_1.Top = triangle55_2.Top
                                        triangle55_1.Left = triangle55_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' With the piece now above the anchor, a placed piece exactly 30 pixels to the left is
            ' checked on its right side (d) with codes 1 to 4. A match fills chiffre3d and sets
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle55_1.Left - 30 = ctrl2.Left And triangle55_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_1.Top = triangle55_2.Top
                                            triangle55_1.Left = triangle55_2.Left
                                            triangle55_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' A placed piece exactly 30 pixels to the right is then checked on its left side (g)
            ' with codes 3 or 4. A rejection undoes the drop and re-enables the piece.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle55_1.Left + 30 = ctrl3.Left And triangle55_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle55_1.Top = triangle55_2.Top
                                            triangle55_1.Left = triangle55_2.Left
                                            triangle55_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This occupancy check mirrors the two earlier ones and covers the position set by the
            ' above snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                Dim x As Boolean = triangle55_1.Top = ctrl4.Top And triangle55_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle55_1"
                                If x Then

                                    triangle55_1.Enabled = True
                                    triangle55_1.Top = triangle55_2.Top
                                    triangle55_1.Left = triangle55_2.Left
                                    triangle55_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's top value chiffre2h with this piece's bottom value
            ' chiffre1b, because the piece sits on top of the anchor.
            If trg3 = 1 Then
                Dim newfrm3 As calculseul = New calculseul
                newfrm3.Show()

                If operation = 1 Then

                    newfrm3.chiffre1.Text = chiffre2h
                    newfrm3.chiffre2.Text = chiffre1b
                    newfrm3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        newfrm3.chiffre1.Text = chiffre2h
                        newfrm3.chiffre2.Text = chiffre1b
                    Else
                        newfrm3.chiffre1.Text = chiffre1b
                        newfrm3.chiffre2.Text = chiffre2h
                    End If
                    newfrm3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        newfrm3.chiffre1.Text = chiffre2h
                        newfrm3.chiffre2.Text = chiffre1b
                    Else
                        newfrm3.chiffre1.Text = chiffre1b
                        newfrm3.chiffre2.Text = chiffre2h
                    End If
                    newfrm3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        newfrm3.chiffre1.Text = chiffre2h
                        newfrm3.chiffre2.Text = chiffre1b
                    Else
                        newfrm3.chiffre1.Text = chiffre1b
                        newfrm3.chiffre2.Text = chiffre2h
                    End If
                    newfrm3.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with this piece's left value
                ' chiffre1g, with the same operator rules as before.
                If trd3 = 1 Then

                    If operation = 1 Then
                        newfrm3.chiffre3.Text = chiffre3d
                        newfrm3.chiffre4.Text = chiffre1g
                        newfrm3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            newfrm3.chiffre3.Text = chiffre3d
                            newfrm3.chiffre4.Text = chiffre1g
                        Else
                            newfrm3.chiffre3.Text = chiffre1g
                            newfrm3.chiffre4.Text = chiffre3d
                        End If
                        newfrm3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newfrm3.chiffre3.Text = chiffre3d
                            newfrm3.chiffre4.Text = chiffre1g
                        Else
                            newfrm3.chiffre3.Text = chiffre1g
                            newfrm3.chiffre4.Text = chiffre3d
                        End If
                        newfrm3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            newfrm3.chiffre3.Text = chiffre3d
                            newfrm3.chiffre4.Text = chiffre1g
                        Else
                            newfrm3.chiffre3.Text = chiffre1g
                            newfrm3.chiffre4.Text = chiffre3d
                        End If
                        newfrm3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 and the "/" handling below are keyed on trh3 and trd3, in the same way as
                ' for the other two forms.
                If trh3 = 1 Then
                    If operation = 1 Then

                        newfrm3.chiffre5.Text = chiffre4h
                        newfrm3.chiffre6.Text = chiffre1b
                        newfrm3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            newfrm3.chiffre5.Text = chiffre4h
                            newfrm3.chiffre6.Text = chiffre1b
                        Else
                            newfrm3.chiffre5.Text = chiffre1b
                            newfrm3.chiffre6.Text = chiffre4h
                        End If
                        newfrm3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            newfrm3.chiffre5.Text = chiffre4h
                            newfrm3.chiffre6.Text = chiffre1b
                        Else
                            newfrm3.chiffre5.Text = chiffre1b
                            newfrm3.chiffre6.Text = chiffre4h
                        End If
                        newfrm3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            newfrm3.chiffre5.Text = chiffre4h
                            newfrm3.chiffre6.Text = chiffre1b
                        Else
                            newfrm3.chiffre5.Text = chiffre1b
                            newfrm3.chiffre6.Text = chiffre4h
                        End If
                        newfrm3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    newfrm3.chiffre3.Text = "/"
                    newfrm3.chiffre4.Text = "/"
                    newfrm3.resultat2.Text = "/"
                    newfrm3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    newfrm3.chiffre5.Text = "/"
                    newfrm3.chiffre6.Text = "/"
                    newfrm3.resultat3.Text = "/"
                    newfrm3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    newfrm3.total.Text = "/"
                    newfrm3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    newfrm3.m1.Text = nombrechiffre & " x"
                    newfrm3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        newfrm3.m3.Text = nombrechiffre & " x"
                        newfrm3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        newfrm3.m5.Text = nombrechiffre & " x"
                        newfrm3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Every successful snap counts one placed piece. compteurtriangle keeps its value between
        ' releases, and that value is shown in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' With no anchor found at all, the piece returns to triangle55_2's position. Enabled is
        ' not touched on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_1.Top = triangle55_2.Top
            triangle55_1.Left = triangle55_2.Left


        End If

    End Sub

End Class
