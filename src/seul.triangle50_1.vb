' Handles the release of the piece triangle50_1 on the seul form. A right click swaps it for
' triangle50_2; any other release tries to snap it onto an already placed piece in Panel1. Three
' placements are tried in turn: to the right of a placed piece, to its left, then above it. Each
' one reads colour codes and numbers of the touching pieces through the shared fields
' couleur1/couleur and chiffre/chiffrage before it accepts. A rejection moves the piece back to
' triangle50_2's position and leaves at once. An acceptance opens a calculseul form filled with up
' to three operand pairs, using the sign that operation selects, and raises the placed-piece
' counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle50_1. It talks to the rest of the class only
    ''' through shared fields (trg1..trh3, chiffre*, couleur*, operation, compteurtriangle) and the
    ''' Panel1 controls, so their values on entry and exit matter to the other handlers.
    ''' </summary>
    Private Sub triangle50_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_1.MouseUpEvent

          ' The right button (2) swaps this piece for triangle50_2, which is then shown on top.
          ' The left button (1) only ends the drag. The right button does not then run the placement
          ' check below.
          If e.button = 2 Then
            triangle50_1.Visible = False
            triangle50_2.Visible = True
            triangle50_2.BringToFront()
            Exit Sub

        End If

        ' Any button other than the right one reaches the placement logic below, not just the left
        ' one; only the left button clears _mouseDown.
        If e.button = 1 Then

            _mouseDown = False

        End If


        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers that belong to this piece's three sides. Each is paired with the number
        ' read from the side of a neighbouring piece that it touches, to form one operation on the
        ' calculseul form.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 5

        ' First attempt: look for a placed piece whose right side lies within 10 pixels of
        ' triangle50_1's left side. Candidate names are triangle1_2 to triangle61_6 with an even
        ' suffix only. The scan does not stop at the first match, so a later match in the loop can
        ' overwrite the values taken from an earlier one.
        For a = 1 To 61

            For b = 2 To 6 Step +2

                ' For a = 12 and b = 4 this gives "triangle12_4". Every name is compared against
                ' all Panel1 controls, so one search makes 183 passes over the panel.
                triangle = "triangle" & a & "_" & b & ""

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False is what marks a piece as already placed. The Top test
                        ' keeps only pieces whose top lies above socle1 by more than one piece
                        ' height. Pieces lower than that are never snap targets, although the
                        ' neighbour searches further down do not apply this test.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle" and takes
                            ' the rest; the length 12 is only an upper bound. "triangle12_4"
                            ' becomes "coul12_4d". couleur1 must be set before couleur_triangle is
                            ' called, because couleur is read right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The target spot is the candidate's Left + 30 at the same Top. With
                            ' the candidate at Left 100, Top 200 and the piece dropped at Left
                            ' 137, Top 195, the differences are 7 and -5, both within ±10, so it
                            ' matches. At Left 141 the difference is 11 and it does not.
                            If triangle50_1.Top - ctrl.Top <= 10 And triangle50_1.Top - ctrl.Top >= -10 And triangle50_1.Left - (ctrl.Left + 30) <= 10 And triangle50_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Any of the colour codes 1 to 4 is accepted on this side. Another
                                ' value means the sides do not fit, and the drop is undone.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffrage works on the name held in chiffre, and the result
                                    ' is read back from chiffred. The copy into chiffre2d must
                                    ' happen before the next chiffrage call overwrites chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snaps the piece exactly to the target spot. The later
                                    ' neighbour checks compare positions with exact equality, so
                                    ' they rely on this snap.
                                    triangle50_1.Top = ctrl.Top
                                    triangle50_1.Left = ctrl.Left + 30
                                    ' Disabling marks triangle50_1 as placed. From here on it also
                                    ' matches the Enabled = False tests in the later scans, which
                                    ' is why the overlap check below excludes its own name.
                                    triangle50_1.Enabled = False
                                    trg1 = 1

                                Else

                                    ' Moves the piece back to where triangle50_2 sits and leaves.
                                    ' This skips the counter update and the final reset at the end
                                    ' of the handler.
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If
                Next

            Next

        Next

        ' Now that the piece is snapped, look for a second placed piece touching its right side,
        ' at exactly Left + 30 on the same row. That piece's left-side colour must be 3 or 4.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step +2

                    triangle2 = "triangle" & c & "_" & d & ""

                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is used because placed pieces sit on the 30-pixel
                                ' horizontal grid produced by the snapping.
                                If triangle50_1.Left + 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the left operand of the second row on
                                        ' the form, paired with this piece's chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' Unlike the first rejection, the piece was already
                                        ' disabled by the snap, so it is re-enabled here to let it
                                        ' be dragged again.
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        triangle50_1.Enabled = True
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Third check: a placed piece exactly 53 pixels lower in the same column, whose "h" colour
        ' must be 1 or 4. A match fills the third row of the form through chiffre4h and trh1.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step +2

                    triangle3 = "triangle" & f & "_" & g & ""

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' 53 is the vertical step between rows. For Top 200 the piece
                                ' below must have Top 253 and the same Left.
                                If triangle50_1.Top + 53 = ctrl3.Top And triangle50_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        triangle50_1.Enabled = True
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If


        ' Overlap check: a placed piece with an odd suffix (1, 3 or 5) sitting exactly on the new
        ' position means the spot is taken, and the drop is undone. This runs after the neighbour
        ' checks but before any form is opened.
        For h = 1 To 61

            For i = 1 To 5 Step +2

                triangle4 = "triangle" & h & "_" & i & ""

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test stops triangle50_1 from colliding with itself. It was
                            ' just disabled and its own suffix is odd, so without the test every
                            ' placement would be rejected here.
                            If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then

                                triangle50_1.Enabled = True
                                triangle50_1.Top = triangle50_2.Top
                                triangle50_1.Left = triangle50_2.Left
                                triangle50_1.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If

                Next
            Next

        Next

        ' The placement stands. A new calculseul form is shown and the operands are written into
        ' its labels after Show. Timer2 and valide.Text are set to 1 for the class's other
        ' handlers to pick up.
        If trg1 = 1 Then


            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". The number
            ' values are assigned straight to Text, so Visual Basic converts them to strings
            ' implicitly.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first. With chiffre2d = 3 and chiffre1g =
                ' 2 the row reads 3 - 2. On equal values the Else branch runs, which gives the
                ' same row.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example 0.7 gives 2.4, so mul = 2 and the piece's own number is shown
                ' first. Randomize reseeds on each call.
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

                ' Division also puts the larger number first, using the same ordering as
                ' subtraction.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' The second row is filled only if a right-hand neighbour was found; otherwise it is
            ' blanked further down.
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


            ' The third row pairs the number of the piece below (chiffre4h) with this piece's
            ' fixed chiffre1b.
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

            ' A missing neighbour turns its row into "/" placeholders and disables that result
            ' box, so only rows with real operands can be answered.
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
            ' With neither extra neighbour there is only one operation, so the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each filled operand label gets the prefix nombrechiffre
            ' followed by " x". Rows that were blanked keep their labels unchanged.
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


        ' Second attempt, reached only when the piece did not snap to the right of anything. It
        ' now looks for a placed piece whose left side is within 10 pixels, with the target spot
        ' at ctrl.Left - 30.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step +2

                    triangle = "triangle" & a & "_" & b & ""

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Same name building as before, but reading the "g" colour of the
                                ' candidate, which must be 3 or 4 here.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' With the candidate at Left 100, the target Left is 70. A drop at
                                ' Left 62 gives a difference of -8, which is accepted.
                                If triangle50_1.Top - ctrl.Top <= 10 And triangle50_1.Top - ctrl.Top >= -10 And triangle50_1.Left - (ctrl.Left - 30) <= 10 And triangle50_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle50_1.Top = ctrl.Top
                                        triangle50_1.Left = ctrl.Left - 30
                                        triangle50_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side placement, and
                                        ' nothing in this handler resets it.
                                        gauche = 1

                                    Else

                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a piece exactly 30 pixels to the left of the snapped position. Its "d"
            ' colour must be 1 to 4, and a match supplies chiffre3d for the second row.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step +2

                        triangle2 = "triangle" & c & "_" & d & ""

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle50_1.Left - 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same below-neighbour check as in the first attempt. It also writes chiffre4h but
            ' sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step +2

                        triangle3 = "triangle" & f & "_" & g & ""

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle50_1.Top + 53 = ctrl3.Top And triangle50_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Same overlap check as in the first attempt, run after the piece has been snapped to
            ' its left-side spot.
            For h = 1 To 61

                For i = 1 To 5 Step +2

                    triangle4 = "triangle" & h & "_" & i & ""

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then

                                    triangle50_1.Enabled = True
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    triangle50_1.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next

            Next

            ' In this branch the row pairings are mirrored: the first row is chiffre2g against
            ' chiffre1d, and the second row is chiffre3d against chiffre1g. The larger-first and
            ' random-order rules stay the same.
            If trg2 = 1 Then


                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"

                    End If

                End If


                If trh2 = 1 Then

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

                ' Same blanking of missing rows as in the first attempt, driven by trd2 and trh2.
                If trd2 = 0 Then

                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If
                If trh2 = 0 Then

                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If


                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then

                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If


        ' Third attempt, only when neither side placement matched. The piece snaps on top of a
        ' placed piece, 53 pixels higher in the same column, and the candidate's "h" colour must
        ' be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step +2

                    triangle = "triangle" & a & "_" & b & ""

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The expression equals triangle50_1.Top - (ctrl.Top - 53). With
                                ' the candidate at Top 300, the target Top is 247, and a drop at
                                ' Top 255 gives 8, which is accepted.
                                If triangle50_1.Top - ctrl.Top + 53 <= 10 And triangle50_1.Top - ctrl.Top + 53 >= -10 And triangle50_1.Left - ctrl.Left <= 10 And triangle50_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snaps the piece one row above the candidate, in the same
                                        ' column.
                                        triangle50_1.Top = ctrl.Top - 53
                                        triangle50_1.Left = ctrl.Left
                                        triangle50_1.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a vertical placement, a placed piece exactly 30 pixels to the left is checked.
            ' A match supplies chiffre3d and sets trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step +2

                        triangle2 = "triangle" & c & "_" & d & ""

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle50_1.Left - 30 = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece exactly 30 pixels to the right is also checked. A match sets trd3 as well,
            ' so either side neighbour fills the second row.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step +2

                        triangle3 = "triangle" & f & "_" & g & ""

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle50_1.Left + 30 = ctrl3.Left And triangle50_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Same overlap check as in the other two attempts, run against the position one row
            ' above the candidate.
            For h = 1 To 61

                For i = 1 To 5 Step +2

                    triangle4 = "triangle" & h & "_" & i & ""

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then

                                    triangle50_1.Enabled = True
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    triangle50_1.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next

            Next

            ' For a vertical placement, the first row pairs the number read from the piece below
            ' (chiffre2h) with this piece's chiffre1b.
            If trg3 = 1 Then


                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = ":"

                End If

                ' The second row uses chiffre3d against chiffre1g, whichever side neighbour set
                ' trd3.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"

                    End If

                End If


                ' trh3 is not set to 1 anywhere in this handler, so this block does not run and
                ' the blanking below clears the third row for a vertical placement.
                If trh3 = 1 Then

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

                ' Same placeholder logic as in the other attempts, driven by trd3 and trh3.
                If trd3 = 0 Then

                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False

                End If
                If trh3 = 0 Then

                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If


                If chiffremultiple = 1 Then

                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then

                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Counted once per successful drop, whichever attempt succeeded. compteur shows the
        ' running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' Reached only when no branch left early. If no attempt matched, the piece moves back to
        ' triangle50_2's position, still enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle50_1.Top = triangle50_2.Top
            triangle50_1.Left = triangle50_2.Left

        End If
    End Sub
End Class
