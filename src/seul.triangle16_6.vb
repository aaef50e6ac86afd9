' Handles the release of the mouse over the triangle16_6 piece on Panel1. It tries to snap the
' piece against a piece that is already placed, checks that the touching sides have compatible
' color codes, and opens a calculseul form showing one arithmetic row for each side that matched.
' Placement is tried in three orders: to the right of a placed piece (trg1), to its left (trg2),
' then below it (trg3). Each later attempt runs only when the earlier ones found nothing, and once
' an anchor is found the piece's other two sides are checked against neighbors at exact offsets.
' Form-level fields carry data between steps: couleur1 or chiffre must be set before
' couleur_triangle or chiffrage is called, and couleur or chiffreg/chiffred/chiffreb are read
' straight afterwards, so that order must be kept.
Option Strict Off
Option Explicit On

Partial Public Class seul
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Every path that rejects a placement moves the piece back onto triangle16_1 and then leaves
    ''' with Exit Sub. For that release no calculseul form opens and compteurtriangle is not
    ''' increased.
    ''' </summary>
    Private Sub triangle16_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_6.MouseUpEvent

' The right button hides this piece and shows triangle16_1 on top. The handler leaves here, so the
' placement checks below do not run after a right-button release.
If e.button = 2 Then
    triangle16_6.Visible = False
    triangle16_1.Visible = True
    triangle16_1.BringToFront()
    Exit Sub
End If
' Only a left-button release clears _mouseDown. A release with any other button except 2 still
' runs the whole placement logic below.
If e.button = 1 Then _mouseDown = False
' The nine flags are cleared on every release so that results from an earlier drop cannot leak
' into this one. trg1, trg2 and trg3 record which anchor placement succeeded; trd and trh record
' whether the second and third sides found a matching neighbor.
trg1 = 0
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0


    ' These are this piece's own fixed operands, one for each side suffix g, d and h. Each is
    ' paired with the value chiffrage yields for the touching side of a neighbor; for example,
    ' with operation 1 and an anchor chiffred of 3, the first row reads 3 + 2.
    chiffre1g = 2
    chiffre1d = 5
    chiffre1h = 8

    ' Builds every candidate name triangle1_1 through triangle61_5, using only the odd suffixes 1,
    ' 3 and 5, and scans all of Panel1's controls for each name. Names with no matching control
    ' are simply never matched. The loops keep running after a match, so a later control inside
    ' the window can snap the piece again and overwrite chiffre2d.
    For a = 1 To 61 Step 1

        For b = 1 To 5 Step 2

            triangle = "triangle" & a & "_" & b

            For Each ctrl In Panel1.Controls

                If ctrl.Name = triangle Then

                    ' Enabled = False is the marker for a placed piece: only disabled controls are
                    ' considered, and a successful snap disables this piece in the same way. The
                    ' height test only allows snapping while the piece's Top is above socle1.Top
                    ' minus triangle1_1.Height; for example, with socle1.Top 400 and a height of
                    ' 50, Top must be below 350.
                    If ctrl.Enabled = False And triangle16_6.Top < Me.socle1.Top - Me.triangle1_1.Height Then

                        ' Mid from character 9 drops the eight letters of "triangle" and keeps the
                        ' rest of the name, so "triangle16_1" gives "16_1" and couleur1 becomes
                        ' "coul16_1d". The trailing letter selects which side of the neighbor is
                        ' being asked about.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                        ' couleur_triangle receives the side's name through couleur1, and the
                        ' couleur value tested below is read right after this call.
                        couleur_triangle()

                        ' Accepts the drop if the piece lies within 10 pixels in both directions
                        ' of the slot 30 pixels to the right of the placed piece. Example: the
                        ' placed piece is at Left 100, Top 200 and the piece is dropped at Left
                        ' 135, Top 195; then 135 - 130 = 5 and 195 - 200 = -5, so it snaps to Left
                        ' 130, Top 200.
                        If triangle16_6.Top - ctrl.Top <= 10 And triangle16_6.Top - ctrl.Top >= -10 And triangle16_6.Left - (ctrl.Left + 30) <= 10 And triangle16_6.Left - (ctrl.Left + 30) >= -10 Then

                            ' A d side accepts codes 2 or 4. Code 4 is accepted on g, d and b
                            ' sides alike throughout this handler.
                            If couleur = 2 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                chiffrage()

                                ' chiffrage is given the same side name through chiffre, and
                                ' chiffred is read back immediately. The value is kept as the left
                                ' operand of the first row.
                                chiffre2d = chiffred

                                ' Snapping to exact coordinates matters because the later neighbor
                                ' and overlap checks compare positions with strict equality, not
                                ' with a window.
                                triangle16_6.Top = ctrl.Top
                                triangle16_6.Left = ctrl.Left + 30
                                triangle16_6.Enabled = False
                                trg1 = 1
                            Else

                                ' The piece has not been disabled yet on this path, so only its
                                ' position is reset before leaving.
                                triangle16_6.Top = triangle16_1.Top
                                triangle16_6.Left = triangle16_1.Left
                                Exit Sub

                            End If

                        End If

                    End If

                End If

            Next
        Next

    Next

    ' Runs only after a right-side snap. The piece now sits on exact coordinates, so its
    ' right-hand neighbor must be exactly 30 pixels further right at the same Top.
    If trg1 = 1 Then

        For c = 1 To 61 Step 1

            For d = 1 To 5 Step 2

                triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                            couleur_triangle()

                                ' The neighbor to the right presents its g side, which touches
                                ' this piece's d side; that is why chiffre3g is later paired with
                                ' chiffre1d.
                                If triangle16_6.Left + 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then

                                    ' A g side accepts codes 1 or 4. Any other code undoes the
                                    ' snap.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        ' The piece was disabled when it snapped, so it must be
                                        ' re-enabled here. Otherwise it would stay marked as
                                        ' placed while sitting back on triangle16_1's spot.
                                        triangle16_6.Enabled = True
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next


            Next

        Next

    End If

    ' The third side is checked against a placed piece exactly 53 pixels above at the same Left.
    ' Its b side is paired with chiffre1h.
    If trg1 = 1 Then

        For f = 1 To 61 Step 1

            For g = 1 To 5 Step 2

                triangle3 = "triangle" & f & "_" & g

                For Each ctrl3 In Panel1.Controls

                If ctrl3.Name = triangle3 Then

                    If ctrl3.Enabled = False Then

                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                            couleur_triangle()

                            If triangle16_6.Top - 53 = ctrl3.Top And triangle16_6.Left = ctrl3.Left Then

                                ' A b side accepts codes 3 or 4.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                    chiffrage()

                                    chiffre4b = chiffreb

                                    trh1 = 1

                                Else

                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    triangle16_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next


    End If


    ' This check rejects a drop onto a spot already occupied by a placed piece with an even suffix
    ' 2, 4 or 6. It runs even when no snap happened. In that case the piece is sent back only if
    ' its unsnapped position happens to equal exactly that of an even-suffixed placed piece.
    For h = 1 To 61 Step 1

        For i = 2 To 6 Step 2

            triangle4 = "triangle" & h & "_" & i

            For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test excludes this piece itself: after snapping it is
                            ' disabled and sits at its own coordinates, so without the test it
                            ' would always match itself.
                            If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then

                                triangle16_6.Enabled = True

                                triangle16_6.Top = triangle16_1.Top
                                triangle16_6.Left = triangle16_1.Left
                                triangle16_6.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

        Next


    Next

    ' A calculseul form is opened only when the right-side anchor succeeded. Reaching this point
    ' also means neither the side checks nor the overlap check rejected the drop.
    If trg1 = 1 Then


        Dim calcul As New calculseul()

        calcul.Show()

        ' Timer2 and valide are set every time any of the three branches opens a form.
        Me.Timer2.Enabled = True
        valide.Text = "1"

        ' The operation values 1 to 4 select +, -, x and : respectively. Any other value leaves
        ' chiffre1, chiffre2 and signe1 as the form created them.
        If operation = 1 Then
            calcul.chiffre1.Text = chiffre2d
            calcul.chiffre2.Text = chiffre1g
            calcul.signe1.Text = "+"
        ElseIf operation = 2 Then

            ' Subtraction puts the larger operand first. Example: chiffre2d 1 and chiffre1g 2 go
            ' to the Else branch and show 2 - 1. With equal values the Else branch runs and gives
            ' the same display.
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
            ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in [1,
            ' 3) and Int gives 1 or 2. Multiplication therefore shows the operands in either order
            ' with roughly equal chance.
            mul = Int((2 * Rnd()) + 1)

            If mul = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g


            Else

                calcul.chiffre1.Text = chiffre1g
                calcul.chiffre2.Text = chiffre2d


            End If
            ' Multiplication needs no ordering rule, so the random order only varies how the row
            ' looks.
            calcul.signe1.Text = "x"

        ElseIf operation = 4 Then

            ' Division uses the same larger-first ordering as subtraction, with the anchor's value
            ' winning only when it is strictly greater.
            If chiffre2d > chiffre1g Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

            Else

                calcul.chiffre1.Text = chiffre1g
                calcul.chiffre2.Text = chiffre2d

            End If
            calcul.signe1.Text = ":"

        End If

        ' The second row is filled only when the right-hand neighbor matched. Its operands are
        ' that neighbor's g value and this piece's chiffre1d.
        If trd1 = 1 Then

            If operation = 1 Then

                calcul.chiffre3.Text = chiffre3g
                calcul.chiffre4.Text = chiffre1d
                calcul.signe2.Text = "+"

            ElseIf operation = 2 Then


                    ' Same larger-first rule as the first row, applied to chiffre3g and chiffre1d.
                    If chiffre3g > chiffre1d Then

                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If

                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Randomize reseeds before each draw, so each row's order is drawn separately.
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

        ' The third row pairs the b value of the piece above with chiffre1h, under the same
        ' per-operation rules as the other rows.
        If trh1 = 1 Then

            If operation = 1 Then

                calcul.chiffre5.Text = chiffre4b
                calcul.chiffre6.Text = chiffre1h
                calcul.signe3.Text = "+"

            ElseIf operation = 2 Then


                If chiffre4b > chiffre1h Then

                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h

                Else

                    calcul.chiffre5.Text = chiffre1h
                    calcul.chiffre6.Text = chiffre4b

                End If

                calcul.signe3.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h

                Else

                    calcul.chiffre5.Text = chiffre1h
                    calcul.chiffre6.Text = chiffre4b

                End If
                calcul.signe3.Text = "x"

            ElseIf operation = 4 Then

                If chiffre4b > chiffre1h Then

                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h

                Else

                    calcul.chiffre5.Text = chiffre1h
                    calcul.chiffre6.Text = chiffre4b

                End If
                calcul.signe3.Text = ":"

            End If

        End If

            ' Rows for unmatched sides show "/" and have their result box disabled, so only the
            ' rows that were matched remain to be filled.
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

            ' total is disabled only when both extra rows are missing. With just one extra row
            ' matched it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label on a filled row is prefixed with
            ' nombrechiffre and " x". Labels m1 and m2 always get the prefix; m3 to m6 get it only
            ' when their row was matched.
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

    ' Second attempt, reached only when no right-side snap happened: the piece is tried to the
    ' left of a placed piece. Here the anchor's g side meets this piece's d side.
    If trg1 = 0 Then

        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        If ctrl.Enabled = False And triangle16_6.Top < Me.socle1.Top - Me.triangle1_1.Height Then

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                            couleur_triangle()

                            ' The window is now centred 30 pixels to the left of the placed piece.
                            ' Example: a placed piece at Left 100, Top 200 and a drop at Left 62,
                            ' Top 204 give 62 - 70 = -8 and 4, so the piece snaps to Left 70, Top
                            ' 200.
                            If triangle16_6.Top - ctrl.Top <= 10 And triangle16_6.Top - ctrl.Top >= -10 And triangle16_6.Left - (ctrl.Left - 30) <= 10 And triangle16_6.Left - (ctrl.Left - 30) >= -10 Then

                                ' The anchor's g side must carry code 1 or 4, and its chiffreg
                                ' value becomes chiffre2g for the first row.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                    chiffrage()

                                    chiffre2g = chiffreg

                                    triangle16_6.Top = ctrl.Top
                                    triangle16_6.Left = ctrl.Left - 30
                                    triangle16_6.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only on this branch and is not read
                                    ' anywhere in this handler.
                                    gauche = 1
                                Else

                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next
            Next

        Next

        ' With the piece on the left, its own left-hand neighbor must sit exactly 30 pixels
        ' further left. That neighbor's d side touches this piece's g side, so chiffre3d is paired
        ' with chiffre1g.
        If trg2 = 1 Then

            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                couleur_triangle()

                                If triangle16_6.Left - 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then

                                    ' A d side again accepts codes 2 or 4. A mismatch re-enables
                                    ' the piece and sends it back, as in the first attempt.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                        chiffrage()

                                        chiffre3d = chiffred

                                        trd2 = 1

                                    Else

                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next


                Next

            Next

        End If

        ' The vertical check is the same as in the first attempt: a piece exactly 53 pixels above,
        ' whose b side must be 3 or 4. It shares chiffre4b with the first attempt, which is safe
        ' because only one attempt can reach its form.
        If trg2 = 1 Then

            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle16_6.Top - 53 = ctrl3.Top And triangle16_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()

                                        chiffre4b = chiffreb

                                        trh2 = 1

                                    Else

                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next


        End If


        ' The overlap check repeats after the left-side attempt. It runs even when trg2 stayed 0,
        ' comparing the unsnapped position against even-suffixed placed pieces.
        For h = 1 To 61 Step 1

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then

                                triangle16_6.Enabled = True

                                triangle16_6.Top = triangle16_1.Top
                                triangle16_6.Left = triangle16_1.Left
                                triangle16_6.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next


        Next

        ' The operand pairs here are mirrored from the first attempt: chiffre2g with chiffre1d,
        ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
        If trg2 = 1 Then


            Dim calcul2 As New calculseul()

            calcul2.Show()

            Me.Timer2.Enabled = True
            valide.Text = "1"

            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2g
                calcul2.chiffre2.Text = chiffre1d
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Larger-first ordering for subtraction, applied to the anchor's g value and this
                ' piece's d value.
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


                    ' Larger-first ordering for the left-hand neighbor's d value against
                    ' chiffre1g.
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

            ' The third row is shown only when the piece above matched, using the same operands as
            ' in the first attempt.
            If trh2 = 1 Then

                If operation = 1 Then

                    calcul2.chiffre5.Text = chiffre4b
                    calcul2.chiffre6.Text = chiffre1h
                    calcul2.signe3.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre4b > chiffre1h Then

                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h

                    Else

                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b

                    End If

                    calcul2.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h

                    Else

                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b

                    End If
                    calcul2.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h

                    Else

                        calcul2.chiffre5.Text = chiffre1h
                        calcul2.chiffre6.Text = chiffre4b

                    End If
                    calcul2.signe3.Text = ":"

                End If

            End If

            ' The same "/" placeholders and disabled result boxes are used for the sides of
            ' calcul2 that did not match.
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

            ' The nombrechiffre prefixes follow the same rule as for the first form, using trd2
            ' and trh2.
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

    ' Third attempt, reached only when neither horizontal snap happened: the piece is tried
    ' directly below a placed piece. The anchor's b side is paired with chiffre1h.
    If trg1 = 0 And trg2 = 0 Then

        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' The same placed-piece marker and height limit apply as in the other two
                        ' searches.
                        If ctrl.Enabled = False And triangle16_6.Top < Me.socle1.Top - Me.triangle1_1.Height Then

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                            couleur_triangle()

                            ' Accepts the drop within 10 pixels of the slot 53 pixels below the
                            ' placed piece. Example: a placed piece at Top 100, Left 40 and a drop
                            ' at Top 158, Left 45 give 158 - 100 - 53 = 5 and 5, so the piece
                            ' snaps to Top 153, Left 40.
                            If triangle16_6.Top - ctrl.Top - 53 <= 10 And triangle16_6.Top - ctrl.Top - 53 >= -10 And triangle16_6.Left - ctrl.Left <= 10 And triangle16_6.Left - ctrl.Left >= -10 Then

                                ' A b side accepts codes 3 or 4, and its chiffreb value is kept as
                                ' chiffre2b.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                    chiffrage()

                                    chiffre2b = chiffreb

                                    triangle16_6.Top = ctrl.Top + 53
                                    triangle16_6.Left = ctrl.Left
                                    triangle16_6.Enabled = False
                                    trg3 = 1

                                Else

                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next
            Next

        Next

        ' Below a placed piece, the side checks look left and right instead of up. First comes the
        ' neighbor exactly 30 pixels left, whose d side pairs with chiffre1g.
        If trg3 = 1 Then

            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                couleur_triangle()

                                If triangle16_6.Left - 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                        chiffrage()

                                        chiffre3d = chiffred

                                        trd3 = 1

                                    Else

                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub


                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Then comes the neighbor exactly 30 pixels right, whose g side pairs with chiffre1d. The
        ' result is stored in trh3 and chiffre4g even though this is a horizontal neighbor.
        If trg3 = 1 Then

            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                couleur_triangle()

                                If triangle16_6.Left + 30 = ctrl3.Left And triangle16_6.Top = ctrl3.Top Then

                                    ' A g side accepts codes 1 or 4. A mismatch re-enables the
                                    ' piece and returns it to triangle16_1's position.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                        chiffrage()

                                        chiffre4g = chiffreg

                                        trh3 = 1

                                    Else

                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If


        ' The overlap check runs once more for the vertical attempt, under the same self-exclusion
        ' rule.
        For h = 1 To 61 Step 1

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then

                                triangle16_6.Enabled = True

                                triangle16_6.Top = triangle16_1.Top
                                triangle16_6.Left = triangle16_1.Left
                                triangle16_6.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next


        Next

        ' The rows of calcul3 are filled as chiffre2b with chiffre1h, chiffre3d with chiffre1g,
        ' and chiffre4g with chiffre1d.
        If trg3 = 1 Then

            Dim calcul3 As New calculseul()

            calcul3.Show()

            Me.Timer2.Enabled = True
            valide.Text = "1"

            ' Each operation follows the same rules as before: + keeps the order, - and : put the
            ' larger value first, and x picks the order at random.
            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2b
                calcul3.chiffre2.Text = chiffre1h
                calcul3.signe1.Text = "+"

            ElseIf operation = 2 Then

                If chiffre2b > chiffre1h Then

                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h

                Else

                    calcul3.chiffre1.Text = chiffre1h
                    calcul3.chiffre2.Text = chiffre2b

                End If

                calcul3.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h

                Else

                    calcul3.chiffre1.Text = chiffre1h
                    calcul3.chiffre2.Text = chiffre2b

                End If
                calcul3.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2b > chiffre1h Then

                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h

                Else

                    calcul3.chiffre1.Text = chiffre1h
                    calcul3.chiffre2.Text = chiffre2b

                End If
                calcul3.signe1.Text = ":"

            End If

            ' The second row is shown only when the left-hand neighbor matched.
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

            ' The third row is shown only when the right-hand neighbor matched.
            If trh3 = 1 Then

                If operation = 1 Then

                    calcul3.chiffre5.Text = chiffre4g
                    calcul3.chiffre6.Text = chiffre1d
                    calcul3.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4g > chiffre1d Then

                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d

                    Else

                        calcul3.chiffre5.Text = chiffre1d
                        calcul3.chiffre6.Text = chiffre4g

                    End If

                    calcul3.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d

                    Else

                        calcul3.chiffre5.Text = chiffre1d
                        calcul3.chiffre6.Text = chiffre4g

                    End If
                    calcul3.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4g > chiffre1d Then

                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d

                    Else

                        calcul3.chiffre5.Text = chiffre1d
                        calcul3.chiffre6.Text = chiffre4g

                    End If
                    calcul3.signe3.Text = ":"

                End If

            End If

            ' The same "/" placeholders and disabled result boxes are used for the unmatched rows
            ' of calcul3.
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

            ' The nombrechiffre prefixes follow the same rule as for the other two forms, using
            ' trd3 and trh3.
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

    ' If none of the three attempts snapped, the piece goes back onto triangle16_1's position. Its
    ' Enabled state is not changed here, because it was never disabled on this path.
    If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

        triangle16_6.Top = triangle16_1.Top

        triangle16_6.Left = triangle16_1.Left


    End If

    ' At most one of the three anchor flags can be 1, so each accepted drop adds exactly one to
    ' the counter shown in compteur. Rejected drops never get this far, because they leave earlier
    ' with Exit Sub.
    If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

        compteurtriangle = compteurtriangle + 1

        compteur.Text = compteurtriangle

    End If

    End Sub
End Class
