' Handles the mouse release on the triangle26_5 picture piece. A right click swaps it for
' triangle26_6. Any other release tries to attach it to a piece already placed (disabled) in
' Panel1. Three attachments are tried in turn: the neighbour 30 pixels to the left, then 30 pixels
' to the right, then 53 pixels below. Each neighbour is checked with couleur_triangle for an
' allowed colour and read with chiffrage for its number, after which the piece's other sides are
' checked against exact neighbours. A colour clash or an overlap sends the piece back to
' triangle26_2's spot. A successful drop opens a calculseul form with one arithmetic row per
' matched side, following the shared operation, chiffremultiple and nombrechiffre settings, and
' raises the placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All data passes through form-level fields: the flags trg1 to trh3, the chiffre values, and
    ''' the couleur1 and chiffre keys read back from couleur_triangle and chiffrage. Each helper
    ''' call must therefore follow the assignment of its key field. Every rejection uses Exit Sub,
    ''' so a later step runs only when the earlier steps accepted the drop.
    ''' </summary>
    Private Sub triangle26_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_5.MouseUpEvent
        ' In the VB6-style button codes, 2 is the right button. The piece is hidden and
        ' triangle26_6 is shown and brought to the front so it draws above Panel1's other pieces.
        ' No placement logic runs for this click.
        If e.button = 2 Then
            triangle26_5.Visible = False
            triangle26_6.Visible = True
            triangle26_6.BringToFront()
            Exit Sub
        End If
        ' Button 1 (left) ends the drag state kept in _mouseDown. Other buttons skip this and go
        ' straight to the placement logic.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' The nine flags are fields, so they are reset on every release. Without the reset, a
        ' previous drop's matches would steer the branch choice and decide which rows of the
        ' calculation form are filled. trg1, trg2 and trg3 mark which attachment was made; the trd
        ' and trh flags mark the extra sides found for it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers for this piece's three sides, each paired with the number
        ' read from the neighbour on that side. chiffre1b is the same variable as the chiffre1B
        ' used later, because VB names are not case-sensitive.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 8

        ' This is the first attachment. It builds names from triangle1_2 to triangle61_6 using
        ' even suffixes only, and looks each one up in Panel1.Controls. For example, a=26 and b=4
        ' give "triangle26_4". Disabled controls are treated as placed pieces.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every control is compared for every built name, and the scan does not stop at a
                ' match, so several placed pieces within range can each be evaluated in one
                ' release.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only placed pieces whose Top is above socle1.Top minus one piece height
                        ' count here. For example, with socle1.Top 500 and a height of 53, a
                        ' candidate needs Top below 447. The exact-position checks that follow do
                        ' not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle26_4" gives the key "coul26_4d". couleur is read only after
                            ' couleur_triangle runs, so the key must be set first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The window is ±10 pixels around the spot 30 pixels right of the
                            ' candidate and level with it. Example: a candidate at Left 100, Top
                            ' 200 and a drop at Left 137, Top 195 give 137−130=7 and 195−200=−5,
                            ' so the piece snaps to Left 130, Top 200.
                            If triangle26_5.Top - ctrl.Top <= 10 And triangle26_5.Top - ctrl.Top >= -10 And triangle26_5.Left - (ctrl.Left + 30) <= 10 And triangle26_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' This side accepts only colour codes 3 and 4; code 4 is accepted
                                ' by every side test in this handler. The number is read through
                                ' chiffrage with the same key and kept as chiffre2d for row one.
                                ' Disabling the piece marks it as placed, so later drops treat it
                                ' as a neighbour.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle26_5.Top = ctrl.Top
                                    triangle26_5.Left = ctrl.Left + 30
                                    triangle26_5.Enabled = False

                                    trg1 = 1
                                Else
                                    ' A piece in range with any other colour sends this piece back
                                    ' to triangle26_2's position and ends the handler. No form
                                    ' opens and the counter does not change.
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left
                                    Exit Sub
                                End If
                            End If


                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, this looks for an exact neighbour 30 pixels to its right at the
        ' same Top. No tolerance is needed because placed pieces sit on exact positions. That
        ' neighbour's "g" key must give colour 1 or 4, and its number becomes chiffre3g for row
        ' two.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle26_5.Left + 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a clash the piece returns to triangle26_2's spot and
                                        ' is re-enabled, which undoes the disable done at the snap
                                        ' so it can be dragged again.
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' This checks for an exact neighbour 53 pixels below at the same Left, read on its "h"
        ' key. Colour 2 or 4 accepts it and stores chiffre4h for row three.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle26_5.Top + 53 = ctrl3.Top And triangle26_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A wrong colour below rejects the whole drop, even though
                                        ' the first side already matched, so the piece leaves its
                                        ' snapped position.
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' The overlap check runs over odd-suffixed names, which include this piece, hence the name
        ' exclusion. Any other placed piece at exactly the same Top and Left rejects the drop. The
        ' check runs whether or not the first attachment succeeded.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then

                                ' Enabled is set both before and after the move, so the piece ends
                                ' enabled at triangle26_2's spot, ready to be dragged again.
                                triangle26_5.Enabled = True
                                triangle26_5.Top = triangle26_2.Top
                                triangle26_5.Left = triangle26_2.Left
                                triangle26_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A new calculseul form is created and shown for each accepted drop. Row one pairs the
        ' neighbour's chiffre2d with this piece's chiffre1g (5). The sign follows operation: 1
        ' gives '+', 2 '-', 3 'x', 4 ':'. Any other value leaves row one as the form shows it.
        If trg1 = 1 Then
            Dim CalculSeul4 As New calculseul
            CalculSeul4.Show()
            If operation = 1 Then
                CalculSeul4.chiffre1.Text = chiffre2d
                CalculSeul4.chiffre2.Text = chiffre1g
                CalculSeul4.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For '-' the larger number goes first. For example, chiffre2d 3 and chiffre1g 5
                ' show "5 - 3", so the expected answer is not negative.
                If chiffre2d > chiffre1g Then
                    CalculSeul4.chiffre1.Text = chiffre2d
                    CalculSeul4.chiffre2.Text = chiffre1g

                Else
                    CalculSeul4.chiffre1.Text = chiffre1g
                    CalculSeul4.chiffre2.Text = chiffre2d
                End If
                CalculSeul4.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2
                ' with equal odds. This picks which factor is shown first. Randomize reseeds from
                ' the timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    CalculSeul4.chiffre1.Text = chiffre2d
                    CalculSeul4.chiffre2.Text = chiffre1g
                Else

                    CalculSeul4.chiffre1.Text = chiffre1g
                    CalculSeul4.chiffre2.Text = chiffre2d
                End If
                CalculSeul4.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' For ':' the larger number also comes first, so 8 and 4 show "8 : 4". Only the
                ' operands are ordered; whether the division comes out exact is not checked.
                If chiffre2d > chiffre1g Then
                    CalculSeul4.chiffre1.Text = chiffre2d
                    CalculSeul4.chiffre2.Text = chiffre1g

                Else
                    CalculSeul4.chiffre1.Text = chiffre1g
                    CalculSeul4.chiffre2.Text = chiffre2d
                End If
                CalculSeul4.signe1.Text = ":"
            End If
            ' Row two is filled only when the neighbour on the right was found. It pairs chiffre3g
            ' with chiffre1d (4) under the same sign and ordering rules as row one.
            If trd1 = 1 Then


                If operation = 1 Then
                    CalculSeul4.chiffre3.Text = chiffre3g
                    CalculSeul4.chiffre4.Text = chiffre1d

                    CalculSeul4.signe2.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        CalculSeul4.chiffre3.Text = chiffre3g
                        CalculSeul4.chiffre4.Text = chiffre1d
                    Else
                        CalculSeul4.chiffre3.Text = chiffre1d
                        CalculSeul4.chiffre4.Text = chiffre3g
                    End If
                    CalculSeul4.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        CalculSeul4.chiffre3.Text = chiffre3g
                        CalculSeul4.chiffre4.Text = chiffre1d
                    Else

                        CalculSeul4.chiffre3.Text = chiffre1d
                        CalculSeul4.chiffre4.Text = chiffre3g
                    End If

                    CalculSeul4.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        CalculSeul4.chiffre3.Text = chiffre3g
                        CalculSeul4.chiffre4.Text = chiffre1d
                    Else
                        CalculSeul4.chiffre3.Text = chiffre1d
                        CalculSeul4.chiffre4.Text = chiffre3g
                    End If
                    CalculSeul4.signe2.Text = ":"

                End If
            End If

            ' Row three pairs chiffre4h from the piece below with chiffre1B, which holds the 8 set
            ' at the top of the handler.
            If trh1 = 1 Then

                If operation = 1 Then
                    CalculSeul4.chiffre5.Text = chiffre4h
                    CalculSeul4.chiffre6.Text = chiffre1B

                    CalculSeul4.signe3.Text = "+"


                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1B Then
                        CalculSeul4.chiffre5.Text = chiffre4h
                        CalculSeul4.chiffre6.Text = chiffre1B
                    Else
                        CalculSeul4.chiffre5.Text = chiffre1B
                        CalculSeul4.chiffre6.Text = chiffre4h
                    End If
                    CalculSeul4.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        CalculSeul4.chiffre5.Text = chiffre4h
                        CalculSeul4.chiffre6.Text = chiffre1B
                    Else

                        CalculSeul4.chiffre5.Text = chiffre1B
                        CalculSeul4.chiffre6.Text = chiffre4h
                    End If

                    CalculSeul4.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1B Then
                        CalculSeul4.chiffre5.Text = chiffre4h
                        CalculSeul4.chiffre6.Text = chiffre1B
                    Else
                        CalculSeul4.chiffre5.Text = chiffre1B
                        CalculSeul4.chiffre6.Text = chiffre4h
                    End If
                    CalculSeul4.signe3.Text = ":"

                End If


            End If
            ' A missing side shows "/" in its operands and answer box, and the box is disabled so
            ' only matched rows can be answered.
            If trd1 = 0 Then
                CalculSeul4.chiffre3.Text = "/"
                CalculSeul4.chiffre4.Text = "/"
                CalculSeul4.resultat2.Text = "/"
                CalculSeul4.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                CalculSeul4.chiffre5.Text = "/"
                CalculSeul4.chiffre6.Text = "/"

                CalculSeul4.resultat3.Text = "/"
                CalculSeul4.resultat3.Enabled = False

            End If
            ' When both extra sides are missing, the total box is disabled too, leaving row one as
            ' the only answerable row.
            If trd1 = 0 And trh1 = 0 Then
                CalculSeul4.total.Text = "/"
                CalculSeul4.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown row's two operands get nombrechiffre followed
            ' by " x". Rows blanked above get no label.
            If chiffremultiple = 1 Then

                CalculSeul4.m1.Text = nombrechiffre & " x"
                CalculSeul4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    CalculSeul4.m3.Text = nombrechiffre & " x"
                    CalculSeul4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    CalculSeul4.m5.Text = nombrechiffre & " x"
                    CalculSeul4.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If

        ' The second attachment is tried only when the first failed. The piece snaps 30 pixels to
        ' the left of a placed piece, matched on that piece's "g" key. Example: a candidate at
        ' Left 100 and a drop at Left 75 give 75−70=5, so the piece snaps to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle26_5.Top - ctrl.Top <= 10 And triangle26_5.Top - ctrl.Top >= -10 And triangle26_5.Left - (ctrl.Left - 30) <= 10 And triangle26_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour 1 or 4 accepts the snap and stores chiffre2g. gauche
                                    ' is set to 1 only in this branch.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle26_5.Top = ctrl.Top
                                        triangle26_5.Left = ctrl.Left - 30
                                        triangle26_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' The Else branch rejects the drop the same way as in the
                                        ' first attachment: the piece goes back to triangle26_2's
                                        ' spot and the handler ends.
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left


                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next

            ' The far side now lies 30 pixels to the piece's left. That neighbour's "d" key must
            ' give colour 3 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_5.Left - 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' On a clash the snap is undone: the piece moves back
                                            ' and is re-enabled.
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The same exact check below, at Top+53, feeds chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle26_5.Top + 53 = ctrl3.Top And triangle26_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The same overlap rejection as before runs again for this branch.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then

                                    triangle26_5.Enabled = True
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left
                                    triangle26_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For this branch, row one pairs chiffre2g with chiffre1d (4), row two pairs chiffre3d
            ' with chiffre1g (5), and row three pairs chiffre4h with chiffre1B (8).
            If trg2 = 1 Then
                Dim CalculSeul4 As New calculseul
                CalculSeul4.Show()

                If operation = 1 Then
                    CalculSeul4.chiffre1.Text = chiffre2g
                    CalculSeul4.chiffre2.Text = chiffre1d
                    CalculSeul4.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger operand is shown first for '-'. For example, chiffre2g 9 and
                    ' chiffre1d 4 show "9 - 4".
                    If chiffre2g > chiffre1d Then
                        CalculSeul4.chiffre1.Text = chiffre2g
                        CalculSeul4.chiffre2.Text = chiffre1d

                    Else
                        CalculSeul4.chiffre1.Text = chiffre1d
                        CalculSeul4.chiffre2.Text = chiffre2g
                    End If
                    CalculSeul4.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' This draws 1 or 2 as before to pick the order of the two factors.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        CalculSeul4.chiffre1.Text = chiffre2g
                        CalculSeul4.chiffre2.Text = chiffre1d
                    Else

                        CalculSeul4.chiffre1.Text = chiffre1d
                        CalculSeul4.chiffre2.Text = chiffre2g
                    End If
                    CalculSeul4.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' For ':' the operands are ordered larger first, the same way as for '-'.
                    If chiffre2g > chiffre1d Then
                        CalculSeul4.chiffre1.Text = chiffre2g
                        CalculSeul4.chiffre2.Text = chiffre1d

                    Else
                        CalculSeul4.chiffre1.Text = chiffre1d
                        CalculSeul4.chiffre2.Text = chiffre2g
                    End If
                    CalculSeul4.signe1.Text = ":"
                End If


                ' Row two appears only when the neighbour on the left was matched through trd2.
                If trd2 = 1 Then


                    If operation = 1 Then
                        CalculSeul4.chiffre3.Text = chiffre3d
                        CalculSeul4.chiffre4.Text = chiffre1g

                        CalculSeul4.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            CalculSeul4.chiffre3.Text = chiffre3d
                            CalculSeul4.chiffre4.Text = chiffre1g
                        Else
                            CalculSeul4.chiffre3.Text = chiffre1g
                            CalculSeul4.chiffre4.Text = chiffre3d
                        End If
                        CalculSeul4.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            CalculSeul4.chiffre3.Text = chiffre3d
                            CalculSeul4.chiffre4.Text = chiffre1g
                        Else

                            CalculSeul4.chiffre3.Text = chiffre1g
                            CalculSeul4.chiffre4.Text = chiffre3d
                        End If

                        CalculSeul4.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            CalculSeul4.chiffre3.Text = chiffre3d
                            CalculSeul4.chiffre4.Text = chiffre1g
                        Else
                            CalculSeul4.chiffre3.Text = chiffre1g
                            CalculSeul4.chiffre4.Text = chiffre3d
                        End If

                        CalculSeul4.signe2.Text = ":"

                    End If
                End If

                ' Row three appears only when the piece below was matched through trh2.
                If trh2 = 1 Then


                    If operation = 1 Then
                        CalculSeul4.chiffre5.Text = chiffre4h
                        CalculSeul4.chiffre6.Text = chiffre1B

                        CalculSeul4.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1B Then
                            CalculSeul4.chiffre5.Text = chiffre4h
                            CalculSeul4.chiffre6.Text = chiffre1B
                        Else
                            CalculSeul4.chiffre5.Text = chiffre1B
                            CalculSeul4.chiffre6.Text = chiffre4h
                        End If
                        CalculSeul4.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            CalculSeul4.chiffre5.Text = chiffre4h
                            CalculSeul4.chiffre6.Text = chiffre1B
                        Else

                            CalculSeul4.chiffre5.Text = chiffre1B
                            CalculSeul4.chiffre6.Text = chiffre4h
                        End If

                        CalculSeul4.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1B Then
                            CalculSeul4.chiffre5.Text = chiffre4h
                            CalculSeul4.chiffre6.Text = chiffre1B
                        Else
                            CalculSeul4.chiffre5.Text = chiffre1B
                            CalculSeul4.chiffre6.Text = chiffre4h
                        End If
                        CalculSeul4.signe3.Text = ":"

                    End If


                End If
                ' Rows whose side was not matched are blanked with "/" and their answer boxes
                ' disabled.
                If trd2 = 0 Then
                    CalculSeul4.chiffre3.Text = "/"
                    CalculSeul4.chiffre4.Text = "/"
                    CalculSeul4.resultat2.Text = "/"
                    CalculSeul4.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    CalculSeul4.chiffre5.Text = "/"
                    CalculSeul4.chiffre6.Text = "/"

                    CalculSeul4.resultat3.Text = "/"
                    CalculSeul4.resultat3.Enabled = False

                End If
                ' When only row one is shown, the total box is blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    CalculSeul4.total.Text = "/"
                    CalculSeul4.total.Enabled = False
                End If
                ' The labels are added to row one and to whichever extra rows were filled.
                If chiffremultiple = 1 Then

                    CalculSeul4.m1.Text = nombrechiffre & " x"
                    CalculSeul4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        CalculSeul4.m3.Text = nombrechiffre & " x"
                        CalculSeul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        CalculSeul4.m5.Text = nombrechiffre & " x"
                        CalculSeul4.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If

        End If

        ' The third attachment is tried when neither side attachment was made. The piece goes 53
        ' pixels above a placed piece at the same Left, matched on that piece's "h" key with
        ' colour 2 or 4. Example: a candidate at Top 300 accepts drops with Top from 237 to 257
        ' and snaps the piece to 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle26_5.Top - ctrl.Top + 53 <= 10 And triangle26_5.Top - ctrl.Top + 53 >= -10 And triangle26_5.Left - ctrl.Left <= 10 And triangle26_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle26_5.Top = ctrl.Top - 53
                                        triangle26_5.Left = ctrl.Left
                                        triangle26_5.Enabled = False
                                        ' Only trg3 marks this branch; the value read becomes
                                        ' chiffre2h for row one.
                                        trg3 = 1

                                    Else
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left


                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next

            ' Both sides are then checked exactly. First, a piece 30 pixels to the left, read on
            ' its "d" key with colour 3 or 4, gives chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_5.Left - 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Next, a piece 30 pixels to the right is read on its "g" key with colour 1 or 4 and
            ' stores chiffre3g. This check also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle26_5.Left + 30 = ctrl3.Left And triangle26_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' A clash on this side rejects the whole drop and
                                            ' re-enables the piece at triangle26_2's spot.
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' The overlap rejection runs once more before the form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then

                                    triangle26_5.Enabled = True
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left
                                    triangle26_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2h from the piece below with chiffre1B (8). Row two pairs
            ' chiffre3d with chiffre1g (5).
            If trg3 = 1 Then
                Dim CalculSeul4 As New calculseul
                CalculSeul4.Show()

                If operation = 1 Then
                    CalculSeul4.chiffre1.Text = chiffre2h
                    CalculSeul4.chiffre2.Text = chiffre1B
                    CalculSeul4.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' As in the other branches, '-' shows the larger number first, so 2 and 8 give
                    ' "8 - 2".
                    If chiffre2h > chiffre1B Then
                        CalculSeul4.chiffre1.Text = chiffre2h
                        CalculSeul4.chiffre2.Text = chiffre1B

                    Else
                        CalculSeul4.chiffre1.Text = chiffre1B
                        CalculSeul4.chiffre2.Text = chiffre2h
                    End If
                    CalculSeul4.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' This draws 1 or 2 to pick the order of the factors in row one.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        CalculSeul4.chiffre1.Text = chiffre2h
                        CalculSeul4.chiffre2.Text = chiffre1B
                    Else

                        CalculSeul4.chiffre1.Text = chiffre1B
                        CalculSeul4.chiffre2.Text = chiffre2h
                    End If
                    CalculSeul4.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1B Then
                        CalculSeul4.chiffre1.Text = chiffre2h
                        CalculSeul4.chiffre2.Text = chiffre1B

                    Else
                        CalculSeul4.chiffre1.Text = chiffre1B
                        CalculSeul4.chiffre2.Text = chiffre2h
                    End If
                    CalculSeul4.signe1.Text = ":"
                End If

                ' Row two is filled when trd3 was set by either side check above.
                If trd3 = 1 Then

                    If operation = 1 Then
                        CalculSeul4.chiffre3.Text = chiffre3d
                        CalculSeul4.chiffre4.Text = chiffre1g

                        CalculSeul4.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            CalculSeul4.chiffre3.Text = chiffre3d
                            CalculSeul4.chiffre4.Text = chiffre1g
                        Else
                            CalculSeul4.chiffre3.Text = chiffre1g
                            CalculSeul4.chiffre4.Text = chiffre3d
                        End If
                        CalculSeul4.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            CalculSeul4.chiffre3.Text = chiffre3d
                            CalculSeul4.chiffre4.Text = chiffre1g
                        Else

                            CalculSeul4.chiffre3.Text = chiffre1g
                            CalculSeul4.chiffre4.Text = chiffre3d
                        End If

                        CalculSeul4.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            CalculSeul4.chiffre3.Text = chiffre3d
                            CalculSeul4.chiffre4.Text = chiffre1g
                        Else
                            CalculSeul4.chiffre3.Text = chiffre1g
                            CalculSeul4.chiffre4.Text = chiffre3d
                        End If

                        CalculSeul4.signe2.Text = ":"

                    End If
                End If
                ' Row three is filled only when trh3 is 1 at this point.
                If trh3 = 1 Then


                    If operation = 1 Then
                        CalculSeul4.chiffre5.Text = chiffre4h
                        CalculSeul4.chiffre6.Text = chiffre1B

                        CalculSeul4.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1B Then
                            CalculSeul4.chiffre5.Text = chiffre4h
                            CalculSeul4.chiffre6.Text = chiffre1B
                        Else
                            CalculSeul4.chiffre5.Text = chiffre1B
                            CalculSeul4.chiffre6.Text = chiffre4h
                        End If
                        CalculSeul4.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            CalculSeul4.chiffre5.Text = chiffre4h
                            CalculSeul4.chiffre6.Text = chiffre1B
                        Else

                            CalculSeul4.chiffre5.Text = chiffre1B
                            CalculSeul4.chiffre6.Text = chiffre4h
                        End If

                        CalculSeul4.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1B Then
                            CalculSeul4.chiffre5.Text = chiffre4h
                            CalculSeul4.chiffre6.Text = chiffre1B
                        Else
                            CalculSeul4.chiffre5.Text = chiffre1B
                            CalculSeul4.chiffre6.Text = chiffre4h
                        End If
                        CalculSeul4.signe3.Text = ":"

                    End If


                End If

                ' Unmatched rows are blanked and their answer boxes disabled, the same way as in
                ' the other branches.
                If trd3 = 0 Then
                    CalculSeul4.chiffre3.Text = "/"
                    CalculSeul4.chiffre4.Text = "/"
                    CalculSeul4.resultat2.Text = "/"
                    CalculSeul4.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    CalculSeul4.chiffre5.Text = "/"
                    CalculSeul4.chiffre6.Text = "/"

                    CalculSeul4.resultat3.Text = "/"
                    CalculSeul4.resultat3.Enabled = False

                End If
                ' With both extra rows blanked, the total box is disabled as well.
                If trd3 = 0 And trh3 = 0 Then
                    CalculSeul4.total.Text = "/"
                    CalculSeul4.total.Enabled = False
                End If
                ' The operand labels are written for row one and for any filled extra row.
                If chiffremultiple = 1 Then
                    CalculSeul4.m1.Text = nombrechiffre & " x"
                    CalculSeul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        CalculSeul4.m3.Text = nombrechiffre & " x"
                        CalculSeul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        CalculSeul4.m5.Text = nombrechiffre & " x"
                        CalculSeul4.m6.Text = nombrechiffre & " x"

                    End If
                End If

            End If


        End If

        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. Rejections
        ' exit earlier and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' When no attachment was made, the piece returns to triangle26_2's spot. Enabled is not
        ' changed on this path, so the piece can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_5.Top = triangle26_2.Top
            triangle26_5.Left = triangle26_2.Left
        End If
    End Sub


End Class
