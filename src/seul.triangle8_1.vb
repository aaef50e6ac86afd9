' Handles the release of the draggable piece triangle8_1 on a board of pieces inside Panel1. It
' tries to snap the piece next to or above a fixed piece, checks that each touching side has an
' accepted colour value, and then opens a calculseul window with one to three arithmetic lines
' built from the numbers on those touching sides. Three placements are tried in order: to the
' right of a fixed piece, to the left of one, then above one, and a later attempt runs only if no
' earlier one anchored the piece. Form-level fields carry the state between steps: couleur1 is set
' before couleur_triangle and couleur is read afterwards, chiffre is set before chiffrage and the
' result is read from chiffred, chiffreg or chiffreh, and the trg, trd and trh flags record what
' matched. A rejected placement puts triangle8_1 back on triangle8_2's position and leaves the
' handler.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Buttons are tested by value: 2 takes the swap branch, 1 also clears _mouseDown, and any
    ''' value other than 2 falls through to the placement logic below.
    ''' </summary>
    Private Sub triangle8_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_1.MouseUpEvent

        ' A right-click swaps in triangle8_2 and brings it to the front. The rest of the handler
        ' does not run after a right release.
        If e.button = 2 Then
            triangle8_1.Visible = False
            triangle8_2.Visible = True
            triangle8_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, but the placement search still runs for any other
        ' button except 2.
        If e.button = 1 Then

            _mouseDown = False

        End If


        ' Every release starts with all nine flags at 0. The suffix 1, 2 or 3 matches the
        ' placement attempt. trg marks that the attempt anchored the piece, and trd and trh mark
        ' that the second and third calculation lines can be filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These fixed values are triangle8_1's own operands. chiffre1g is paired with the number
        ' read from a piece on its left, chiffre1d with a piece on its right, and chiffre1b with a
        ' piece it touches vertically.
        chiffre1g = 1
        chiffre1d = 2
        chiffre1b = 7

        ' Attempt 1 scans the even-numbered names triangle1_2 through triangle61_6 for a fixed
        ' piece that triangle8_1 can sit 30 pixels to the right of. Each name gets a full pass
        ' over Panel1.Controls, so a name with no control is skipped without error.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Get all controls from the panel, and then read through
                ' them with a For Each loop to find the matching controls.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only disabled pieces count as fixed. Of those, only pieces whose Top
                        ' lies above socle1.Top minus one piece height (triangle1_1.Height) may
                        ' anchor; pieces lower than that are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the "triangle" prefix, so for
                            ' "triangle12_4" couleur1 becomes "coul12_4d". couleur_triangle is
                            ' called straight after, and couleur is read once it returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap tolerance is 10 pixels either way on both axes, around the
                            ' spot at the same Top and Left + 30. Example: the piece is at Top
                            ' 100, Left 200 and triangle8_1 is released at Top 107, Left 238. Then
                            ' 107 - 100 = 7 and 238 - 230 = 8, both in range, so it snaps to Top
                            ' 100, Left 230.
                            If triangle8_1.Top - ctrl.Top <= 10 And triangle8_1.Top - ctrl.Top >= -10 And triangle8_1.Left - (ctrl.Left + 30) <= 10 And triangle8_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's "d" side must be couleur 2 or 4. Any other value
                                ' sends triangle8_1 home and ends the handler with no form and no
                                ' counter change.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, so chiffrage reads
                                    ' the number of the same side; the result is taken from
                                    ' chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping aligns the piece exactly, which matters because the
                                    ' neighbour checks below use strict equality. Disabling marks
                                    ' triangle8_1 as fixed like the other pieces, which is why the
                                    ' overlap scan further down must skip its own name.
                                    triangle8_1.Top = ctrl.Top
                                    triangle8_1.Left = ctrl.Left + 30
                                    triangle8_1.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left

                                    Exit Sub

                                End If


                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' With the piece anchored, this looks for a fixed even-numbered piece exactly 30 pixels to
        ' its right at the same Top. That piece's "g" side must be couleur 3 or 4, and its number
        ' becomes the second line's operand through chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    ' Get all controls from the panel, and then read through
                    ' them with a For Each loop to find the matching controls.
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Exact pixel equality is enough here only because triangle8_1 was
                                ' just snapped; a piece even one pixel off is treated as no
                                ' neighbour at all.
                                If triangle8_1.Left + 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' triangle8_1 was disabled at the snap, so it is
                                        ' re-enabled as well as moved back. trg1 stays 1, but Exit
                                        ' Sub skips the form and the counter.
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True

                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' The same check for the piece directly below: Top + 53 with the same Left. Its "h" side
        ' must be couleur 1 or 4, and its number goes into chiffre4h for the third line.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    ' Get all controls from the panel, and then read through
                    ' them with a For Each loop to find the matching controls.
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' The 53-pixel step is the same vertical spacing used by attempt
                                ' 3, which places the piece at ctrl.Top - 53.
                                If triangle8_1.Top + 53 = ctrl3.Top And triangle8_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        triangle8_1.Enabled = True

                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' Overlap check over the odd-numbered names (_1, _3, _5). If a fixed odd piece sits
        ' exactly on triangle8_1's current spot, the placement is undone. The name test is needed
        ' because triangle8_1 is odd-numbered itself and, after a snap, is disabled at that very
        ' spot.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                ' Get all controls from the panel, and then read through
                ' them with a For Each loop to find the matching controls.
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then

                                triangle8_1.Enabled = True
                                triangle8_1.Top = triangle8_2.Top
                                triangle8_1.Left = triangle8_2.Left

                                triangle8_1.Enabled = True

                                ' Leaving here skips the calculation form and the counter even
                                ' when trg1 is already 1.
                                Exit Sub

                            End If


                        End If
                    End If
                Next
            Next

        Next

        ' Each successful placement opens its own calculseul window, and this handler keeps no
        ' reference to it after returning. The operand and sign boxes are written after Show.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()

            ' Timer2 and valide are set the same way by every attempt that opens a form.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign for the line. For 1 (addition) the anchor's number always
            ' comes first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger operand goes first, so chiffre2d = 3 and chiffre1g =
                ' 1 gives "3 - 1". On a tie the Else branch puts chiffre1g first, which shows the
                ' same two numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' mul is 1 or 2 because Rnd returns values from 0 up to but not including 1. For
                ' example, Rnd 0.7 gives Int(2.4) = 2, so the order of the two factors is a coin
                ' toss. Randomize reseeds from the system timer before each draw.
                Randomize()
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
                ' Division orders the operands like subtraction, larger first; no check on exact
                ' divisibility is made here.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' The second line pairs the right-hand neighbour's number (chiffre3g) with
            ' triangle8_1's own chiffre1d, using the same four operation rules as the first line.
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
            ' The third line pairs the number of the piece below (chiffre4h) with chiffre1b.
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

            ' A line with no matching neighbour is filled with "/" and its result box is disabled,
            ' so only existing lines can be answered.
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

            ' The total box is disabled only when the first line stands alone, with neither a
            ' second nor a third line.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand of a filled line gets a label showing
            ' nombrechiffre followed by " x", for example "3 x". m1 and m2 are always set; m3 to
            ' m6 only for lines that exist.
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

        ' Attempt 2 runs only if attempt 1 did not anchor. Here triangle8_1 sits 30 pixels to the
        ' left of a fixed even piece, whose "g" side must be couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    ' Get all controls from the panel, and then read through
                    ' them with a For Each loop to find the matching controls.
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same 10-pixel window, now centred on Left - 30. Example:
                                ' ctrl.Left 200 and a release at Left 165 gives 165 - 170 = -5, in
                                ' range, so the piece snaps to Left 170.
                                If triangle8_1.Top - ctrl.Top <= 10 And triangle8_1.Top - ctrl.Top >= -10 And triangle8_1.Left - (ctrl.Left - 30) <= 10 And triangle8_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle8_1.Top = ctrl.Top
                                        triangle8_1.Left = ctrl.Left - 30
                                        triangle8_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here, and nothing in this handler
                                        ' reads or clears it.
                                        gauche = 1

                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next

            Next


            ' Looks for the neighbour on the left: a fixed even piece exactly at Left - 30 and the
            ' same Top. Its "d" side must be couleur 2 or 4, and a match stores chiffred in
            ' chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        ' Get all controls from the panel, and then read through
                        ' them with a For Each loop to find the matching controls.
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle8_1.Left - 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True

                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The same check as in attempt 1 for the piece below, filling chiffre4h and setting
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        ' Get all controls from the panel, and then read through
                        ' them with a For Each loop to find the matching controls.
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle8_1.Top + 53 = ctrl3.Top And triangle8_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True

                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' The same overlap undo as after attempt 1, applied to the position attempt 2 may have
            ' produced.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ' Get all controls from the panel, and then read through
                    ' them with a For Each loop to find the matching controls.
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then

                                    triangle8_1.Enabled = True
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left

                                    triangle8_1.Enabled = True

                                    Exit Sub

                                End If


                            End If
                        End If
                    Next
                Next

            Next


            ' The form for attempt 2. Its first line pairs the anchor on the right (chiffre2g)
            ' with chiffre1d.
            If trg2 = 1 Then

                Dim calcul1 As New calculseul
                calcul1.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                ' The sign and operand order follow the same rules as in attempt 1: addition keeps
                ' the anchor first, subtraction and division put the larger number first, and
                ' multiplication uses a random order.
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If

                    calcul1.signe1.Text = ":"

                End If

                ' The second line pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"

                    End If

                End If
                ' The third line pairs the piece below (chiffre4h) with chiffre1b, as in attempt
                ' 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"

                    End If

                End If

                ' Missing lines are blanked with "/" exactly as in attempt 1.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False

                End If

                ' The total box is disabled only when both extra lines are absent.
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False

                End If

                ' Multiplier labels for nombrechiffre are set the same way as in attempt 1.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' Attempt 3 runs only when neither sideways placement anchored the piece. triangle8_1 goes
        ' 53 pixels above a fixed even piece, whose "h" side must be couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    ' Get all controls from the panel, and then read through
                    ' them with a For Each loop to find the matching controls.
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The window is centred on Top = ctrl.Top - 53 at the same Left.
                                ' Example: ctrl.Top 300 and a release at Top 250 gives 250 - 300 +
                                ' 53 = 3, in range, so the piece snaps to Top 247.
                                If triangle8_1.Top - ctrl.Top + 53 <= 10 And triangle8_1.Top - ctrl.Top + 53 >= -10 And triangle8_1.Left - ctrl.Left <= 10 And triangle8_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle8_1.Top = ctrl.Top - 53
                                        triangle8_1.Left = ctrl.Left
                                        triangle8_1.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle8_1.Top = triangle8_2.Top
                                        triangle8_1.Left = triangle8_2.Left
                                        Exit Sub

                                    End If


                                End If
                            End If
                        End If
                    Next
                Next

            Next


            ' Looks for a fixed even piece exactly 30 pixels to the left. Its "d" side must be
            ' couleur 2 or 4, and a match stores chiffred in chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        ' Get all controls from the panel, and then read through
                        ' them with a For Each loop to find the matching controls.
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle8_1.Left - 30 = ctrl2.Left And triangle8_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True

                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Looks for a fixed even piece exactly 30 pixels to the right. Its "g" side must be
            ' couleur 3 or 4, and a match stores chiffreg in chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        ' Get all controls from the panel, and then read through
                        ' them with a For Each loop to find the matching controls.
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle8_1.Left + 30 = ctrl3.Left And triangle8_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1


                                        Else
                                            triangle8_1.Top = triangle8_2.Top
                                            triangle8_1.Left = triangle8_2.Left
                                            triangle8_1.Enabled = True

                                            Exit Sub

                                        End If


                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If

            ' The same overlap undo against fixed odd-numbered pieces as in the earlier attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ' Get all controls from the panel, and then read through
                    ' them with a For Each loop to find the matching controls.
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle8_1.Top = ctrl4.Top And triangle8_1.Left = ctrl4.Left And ctrl4.Name <> "triangle8_1" Then

                                    triangle8_1.Enabled = True
                                    triangle8_1.Top = triangle8_2.Top
                                    triangle8_1.Left = triangle8_2.Left

                                    triangle8_1.Enabled = True

                                    Exit Sub

                                End If


                            End If
                        End If
                    Next
                Next

            Next


            ' The form for attempt 3. Its first line pairs the number below the piece (chiffre2h)
            ' with chiffre1b.
            If trg3 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If

                    calcul2.signe1.Text = ":"

                End If

                ' The second line is filled when trd3 is 1, using chiffre3d against chiffre1g.
                If trd3 = 1 Then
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
                ' The third line is filled only when trh3 is 1, with chiffre4h against chiffre1b
                ' as in the other attempts.
                If trh3 = 1 Then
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

                ' Missing lines are blanked with "/" and their result boxes disabled, as before.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False

                End If

                ' The total box is disabled only when the first line stands alone.
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False

                End If

                ' Multiplier labels are set the same way as in the other attempts.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' compteurtriangle counts successful placements and is shown in compteur. It is reached
        ' only when no Exit Sub fired, so rejected or overlapping placements never add to it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' If no attempt anchored the piece, triangle8_1 goes back to triangle8_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_1.Top = triangle8_2.Top
            triangle8_1.Left = triangle8_2.Left
        End If

    End Sub

End Class
